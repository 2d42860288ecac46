' Lets the user edit the channels of the strip chart in the active display window. The same list
' is shown in two grids: a standard DataGridView (ElementiGrid) and a SuperGrid
' (ElementSuperGrid). Both are filled from the chart's ChannelEntries, and each entry's channel
' number is resolved to its CtrlWinClass through FindControlByChannel. Edits in either grid are
' written back to that control and followed by ReLoadSubImageAfterChange(True). The add and delete
' actions disable the form, and the timer rebuilds the rows and re-enables the form once no
' properties or device-channel window is visible. The shared flag
' DBDataGridView_caricamento_finito keeps the grid event handlers inert while the rows are being
' rebuilt.
Imports IxneLor
Imports LandaVik
Imports VallaLin
Imports GallaNor
Imports gridPro = DevComponents.DotNetBar.SuperGrid
Imports System.Windows.Forms
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.SuperGrid.Style
Imports DevComponents.Editors
Imports System.Numerics
Imports AppState
Imports App.Devices
Imports ControlConfiguration
Imports DisplayControl

Namespace MelriZa
Public Class FrmStripChartProp2
    ''' <summary>
    ''' False while LoadRows refills the grids and True afterwards. Every grid handler returns at
    ''' once while it is False, because adding rows and setting cell values raise CellValueChanged
    ''' and related events that would otherwise write half-loaded values back to the controls.
    ''' </summary>
    Private DBDataGridView_caricamento_finito As Boolean

#Region "Gestione tastiera"

    ''' <summary>
    ''' Escape closes the form the same way the OK button does. No other key is handled.
    ''' </summary>
    Private Sub FrmStripChartProp2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode

            Case Keys.Escape
                Me.Close()
        End Select

    End Sub

#End Region

    ''' <summary>
    ''' The form's first fill comes from this handler. Later fills come from the timer and from the
    ''' delete action.
    ''' </summary>
    Private Sub FrmStripChartProp_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadRows()
    End Sub
    ''' <summary>
    ''' Rebuilds both grids from the current strip chart channel list. The loading flag is cleared
    ''' first and set again only after both grids are filled, so handlers fired by the refill do
    ''' nothing.
    ''' </summary>
    Public Sub LoadRows()
        Dim [iDB] As Integer = CalibrationWindowLoader.GetActiveWindowIndex()

        DBDataGridView_caricamento_finito = False

        'Carico le label dei controlli della form nella lingua in uso 
        Carico_lingua_form(MdiController.LanguageDataSet, DisplayState.TitleText, Me, Me.Name, False)

        ' Texts for the add, memory-address and delete buttons come from the "frmWinEditor"
        ' section of the language data, not from this form's own section.
        AddMeasure.Text = MdiController.GetLocalizedText("frmWinEditor", "WINEDITOR_POPUP_MEASURE", Nothing)
        AddMemoryAddress.Text = MdiController.GetLocalizedText("frmWinEditor", "WINEDITOR_POPUP_MEMORYADDRESS", Nothing)
        Delete.Text = MdiController.GetLocalizedText("frmWinEditor", "WINEDITOR_POPUP_DELETE", Nothing)

        UpdateElementiGrid()
        UpdateElementSuperGrid()

        DBDataGridView_caricamento_finito = True
        ' Both add buttons are usable only while the row count is below
        ' MAX_NUMERO_GRANDEZZE_STRIPCHART. Once the count reaches that limit, both are disabled
        ' until a row is removed and the grid is reloaded.
        AddMeasure.Enabled = ElementiGrid.Rows.Count < LandaVik.LorneNex.MAX_NUMERO_GRANDEZZE_STRIPCHART
        AddMemoryAddress.Enabled = ElementiGrid.Rows.Count < LandaVik.LorneNex.MAX_NUMERO_GRANDEZZE_STRIPCHART
    End Sub

    ''' <summary>
    ''' Fills the DataGridView with one row per strip chart channel, in ChannelEntries order. Row i
    ''' therefore holds chart entry i, and ColoreToolStripMenuItem_Click relies on this when it uses
    ''' the chart index as a row index.
    ''' </summary>
    Private Sub UpdateElementiGrid()
        Dim [iDB] As Integer = CalibrationWindowLoader.GetActiveWindowIndex()

        ' Headers are localized strings with every ":" removed, so a text "A:" becomes the header
        ' "A".
        ElementiGrid.Columns("NameC").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT4", Nothing).Replace(":", "")
        ElementiGrid.Columns("DescC").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT1", Nothing).Replace(":", "")
        ElementiGrid.Columns("DeviceC").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT0", Nothing).Replace(":", "")
        ElementiGrid.Columns("AlignC").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT7", Nothing).Replace(":", "")
        ElementiGrid.Columns("MinimumC").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT2", Nothing).Replace(":", "")
        ElementiGrid.Columns("MaximumC").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT3", Nothing).Replace(":", "")
        ElementiGrid.Columns("LeftaxisC").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT5", Nothing).Replace(":", "")
        ElementiGrid.Columns("RightaxisC").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT6", Nothing).Replace(":", "")
        ElementiGrid.Columns("ColourC").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "CMD0", Nothing).Replace(":", "")
        ElementiGrid.Columns("PropertiesC").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "CMD10", Nothing).Replace(":", "")

        ElementiGrid.Columns("AutomaticAxisMinimumValue").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT8", Nothing).Replace(":", "")
        ElementiGrid.Columns("AutomaticAxisMaximumValue").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT9", Nothing).Replace(":", "")

        ' Rows are cleared before the refill, which keeps row indexes equal to chart indexes
        ' starting from 0.
        ElementiGrid.Rows.Clear()

        Dim ind As Integer
        Dim ch As Integer
        Dim ctrl As CtrlWinClass
        Dim ViewOnly As Boolean

        ' For each chart entry, its ChannelNumber is looked up to find the display control that
        ' holds the channel's settings.
        For ind = 0 To DisplayState.DisplayForms(iDB).RealTimeStripChartObject.ChannelEntries.Count - 1
            ch = DisplayState.DisplayForms(iDB).RealTimeStripChartObject.ChannelEntries.Item(ind).ChannelNumber

            ctrl = CalibrationWindowLoader.FindControlByChannel(CType(iDB, Short), ch, ViewOnly)
            Dim idxLoc As Int32


            ' Rows.Add assigns values by position, so this order must match the grid's column
            ' order: hidden index, name, description, device, align, minimum, automatic minimum,
            ' maximum, automatic maximum, left axis, right axis. Str puts a leading space before
            ' non-negative numbers and Trim removes it, so index 3 is stored as "3". The device
            ' column shows the file name of the control's database path without its extension.
            idxLoc = ElementiGrid.Rows.Add(Trim(Str(ind)), _
                                           DisplayState.DisplayForms(iDB).RealTimeStripChartObject.GetChannelTitle(ctrl), _
                                           ctrl.CustomDescription, _
                                           System.IO.Path.GetFileNameWithoutExtension(ctrl.DbMisCompleto_get),
                                           ctrl.AlignToDB,
                                           NUM_to_STRINGA_formato(ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled, ctrl.CustomFormat),
                                           ctrl.GraphAutomaticMinimum,
                                           NUM_to_STRINGA_formato(ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled, ctrl.CustomFormat),
                                           ctrl.GraphAutomaticMaximum,
                                           ctrl.LeftAxisIsVisible,
                                           ctrl.RightAxisIsVisible)

            ' The button cell is made flat so that its BackColor is actually painted, which turns
            ' the colour column into a swatch of the channel's graph colour.
            CType(ElementiGrid.Rows.Item(idxLoc).Cells.Item("ColourC"), DataGridViewButtonCell).FlatStyle = FlatStyle.Flat
            CType(ElementiGrid.Rows.Item(idxLoc).Cells.Item("ColourC"), DataGridViewButtonCell).Style.BackColor = GetNETColorFromInt(ctrl.GraphColor)

            'Se la grandezza è allineata al DB allora forzo lingManuale e lingAutomatico ai valori min e max in DB e non faccio editare
            If ctrl.AlignToDB Then
                ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled = ctrl.DtbLimMinimum_ING_scaled
                ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled = ctrl.DtbLimMaximum_ING_scaled
                ElementiGrid.Rows.Item(idxLoc).Cells("MinimumC").Value = NUM_to_STRINGA_formato(ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled, ctrl.CustomFormat)
                ElementiGrid.Rows.Item(idxLoc).Cells("MaximumC").Value = NUM_to_STRINGA_formato(ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled, ctrl.CustomFormat)
                ElementiGrid.Rows.Item(idxLoc).Cells("MinimumC").ReadOnly = True
                ElementiGrid.Rows.Item(idxLoc).Cells("MinimumC").Style.BackColor = Color.Gray
                ElementiGrid.Rows.Item(idxLoc).Cells("MaximumC").ReadOnly = True
                ElementiGrid.Rows.Item(idxLoc).Cells("MaximumC").Style.BackColor = Color.Gray
            Else
                ElementiGrid.Rows.Item(idxLoc).Cells("MinimumC").ReadOnly = False
                ElementiGrid.Rows.Item(idxLoc).Cells("MinimumC").Style.BackColor = Color.White
                ElementiGrid.Rows.Item(idxLoc).Cells("MaximumC").ReadOnly = False
                ElementiGrid.Rows.Item(idxLoc).Cells("MaximumC").Style.BackColor = Color.White
            End If

        Next

        'Nascondo la colonna "Device" se dbFrozen
        If DisplayState.FormStates(iDB).Frozen = True Then
            ElementiGrid.Columns("DeviceC").Visible = False
        End If


    End Sub

    ''' <summary>
    ''' Same fill as UpdateElementiGrid, but for the SuperGrid. Cell values are set by column name
    ''' rather than by position, and the colour is stored as a Color value that the SuperGrid change
    ''' handler later reads back.
    ''' </summary>
    Private Sub UpdateElementSuperGrid()
        Dim [iDB] As Integer = CalibrationWindowLoader.GetActiveWindowIndex()

        ElementSuperGrid.PrimaryGrid.Columns("NameCS").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT4", Nothing).Replace(":", "")
        ElementSuperGrid.PrimaryGrid.Columns("DescCS").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT1", Nothing).Replace(":", "")
        ElementSuperGrid.PrimaryGrid.Columns("DeviceCS").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT0", Nothing).Replace(":", "")
        ' Besides removing ":", spaces are turned into line breaks so that multi-word headers
        ' wrap. A header "A B:" becomes "A" above "B".
        ElementSuperGrid.PrimaryGrid.Columns("AlignCS").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT7", Nothing).Replace(":", "").Replace(" ", Environment.NewLine)
        ElementSuperGrid.PrimaryGrid.Columns("MinimumCS").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT2", Nothing).Replace(":", "").Replace(" ", Environment.NewLine)
        ElementSuperGrid.PrimaryGrid.Columns("MaximumCS").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT3", Nothing).Replace(":", "").Replace(" ", Environment.NewLine)
        ElementSuperGrid.PrimaryGrid.Columns("LeftaxisCS").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT5", Nothing).Replace(":", "").Replace(" ", Environment.NewLine)
        ElementSuperGrid.PrimaryGrid.Columns("RightaxisCS").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT6", Nothing).Replace(":", "").Replace(" ", Environment.NewLine)
        ElementSuperGrid.PrimaryGrid.Columns("ColourCS").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "CMD0", Nothing).Replace(":", "").Replace(" ", Environment.NewLine)
        ElementSuperGrid.PrimaryGrid.Columns("PropertiesCS").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "CMD10", Nothing).Replace(":", "").Replace(" ", Environment.NewLine)

        ElementSuperGrid.PrimaryGrid.Columns("AutomaticAxisMinimumValueCS").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT8", Nothing).Replace(":", "").Replace(" ", Environment.NewLine)
        ElementSuperGrid.PrimaryGrid.Columns("AutomaticAxisMaximumValueCS").HeaderText = MdiController.GetLocalizedText("frmStripChartProp", "TXT9", Nothing).Replace(":", "").Replace(" ", Environment.NewLine)

        ' The properties column uses the nested ColumnPropertiesEditor button, whose click selects
        ' the row's control the same way the properties column of ElementiGrid does.
        Dim col As gridPro.GridColumn = ElementSuperGrid.PrimaryGrid.Columns("PropertiesCS")
        col.EditorType = GetType(ColumnPropertiesEditor)

        ElementSuperGrid.PrimaryGrid.Rows.Clear()

        Dim ind As Integer = 0
        Dim ch As Integer
        Dim ctrl As CtrlWinClass
        Dim ViewOnly As Boolean
        Dim vRow As gridPro.GridRow

        For ind = 0 To DisplayState.DisplayForms(iDB).RealTimeStripChartObject.ChannelEntries.Count - 1
            ch = DisplayState.DisplayForms(iDB).RealTimeStripChartObject.ChannelEntries.Item(ind).ChannelNumber
            ctrl = CalibrationWindowLoader.FindControlByChannel(CType(iDB, Short), ch, ViewOnly)

            vRow = ElementSuperGrid.PrimaryGrid.NewRow()
            ' The hidden index column keeps the entry's position in ChannelEntries. All SuperGrid
            ' handlers use this value to find the channel again, instead of using the row
            ' position.
            vRow.Cells("IndiceBase0ChartListCS").Value = Trim(Str(ind))
            vRow.Cells("NameCS").Value = DisplayState.DisplayForms(iDB).RealTimeStripChartObject.GetChannelTitle(ctrl)
            vRow.Cells("DescCS").Value = ctrl.CustomDescription
            vRow.Cells("DeviceCS").Value = System.IO.Path.GetFileNameWithoutExtension(ctrl.DbMisCompleto_get)
            vRow.Cells("AlignCS").Value = ctrl.AlignToDB
            vRow.Cells("MinimumCS").Value = NUM_to_STRINGA_formato(ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled, ctrl.CustomFormat)
            vRow.Cells("AutomaticAxisMinimumValueCS").Value = ctrl.GraphAutomaticMinimum
            vRow.Cells("MaximumCS").Value = NUM_to_STRINGA_formato(ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled, ctrl.CustomFormat)
            vRow.Cells("AutomaticAxisMaximumValueCS").Value = ctrl.GraphAutomaticMaximum
            vRow.Cells("LeftaxisCS").Value = ctrl.LeftAxisIsVisible
            vRow.Cells("RightaxisCS").Value = ctrl.RightAxisIsVisible
            ' The colour cell holds a Color converted from the control's integer GraphColor.
            ' ChangeColor converts it back when the cell is edited.
            vRow.Cells("ColourCS").Value = GetNETColorFromInt(ctrl.GraphColor)

            ElementSuperGrid.PrimaryGrid.Rows.Add(vRow)
            ' The row just added is the last one, so its index is Count - 1.
            Dim rowIndex As Integer = ElementSuperGrid.PrimaryGrid.Rows.Count - 1

            'Se la grandezza è allineata al DB allora forzo lingManuale e lingAutomatico ai valori min e max in DB e non faccio editare
            If ctrl.AlignToDB Then
                ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled = ctrl.DtbLimMinimum_ING_scaled
                ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled = ctrl.DtbLimMaximum_ING_scaled
                CType(ElementSuperGrid.PrimaryGrid.Rows(rowIndex), gridPro.GridRow).Cells("MinimumCS").Value = NUM_to_STRINGA_formato(ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled, ctrl.CustomFormat)
                CType(ElementSuperGrid.PrimaryGrid.Rows(rowIndex), gridPro.GridRow).Cells("MaximumCS").Value = NUM_to_STRINGA_formato(ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled, ctrl.CustomFormat)
                CType(ElementSuperGrid.PrimaryGrid.Rows(rowIndex), gridPro.GridRow).Cells("MinimumCS").ReadOnly = True
                CType(ElementSuperGrid.PrimaryGrid.Rows(rowIndex), gridPro.GridRow).Cells("MinimumCS").CellStyles.Default.Background.Color1 = Color.Gray
                CType(ElementSuperGrid.PrimaryGrid.Rows(rowIndex), gridPro.GridRow).Cells("MaximumCS").ReadOnly = True
                CType(ElementSuperGrid.PrimaryGrid.Rows(rowIndex), gridPro.GridRow).Cells("MaximumCS").CellStyles.Default.Background.Color1 = Color.Gray
            Else
                CType(ElementSuperGrid.PrimaryGrid.Rows(rowIndex), gridPro.GridRow).Cells("MinimumCS").ReadOnly = False
                CType(ElementSuperGrid.PrimaryGrid.Rows(rowIndex), gridPro.GridRow).Cells("MinimumCS").CellStyles.Default.Background.Color1 = Color.White
                CType(ElementSuperGrid.PrimaryGrid.Rows(rowIndex), gridPro.GridRow).Cells("MaximumCS").ReadOnly = False
                CType(ElementSuperGrid.PrimaryGrid.Rows(rowIndex), gridPro.GridRow).Cells("MaximumCS").CellStyles.Default.Background.Color1 = Color.White
            End If

        Next

        'Nascondo la colonna "Device" se dbFrozen
        If DisplayState.FormStates(iDB).Frozen = True Then
            DirectCast(ElementSuperGrid.PrimaryGrid.Columns("DeviceCS"), GridElement).Visible = False
        End If


    End Sub
    ''' <summary>
    ''' OK only closes the form. Edits have already been applied to the controls as they were made.
    ''' </summary>
    Private Sub Ok_button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Ok_button.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Polls whether another editing window is open. The properties form or any visible form named
    ''' like FrmDeviceChannel counts as such a window.
    ''' </summary>
    Private Sub StripChartPropTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles StripChartPropTimer.Tick
        Dim WindowsEditVisibility As Boolean = False
        If Not MdiController.PropertiesForm Is Nothing Then
            If MdiController.PropertiesForm.Visible = True Then
                WindowsEditVisibility = True
            End If
        End If
        ' Open forms are scanned only when the properties form is not visible. A match is made by
        ' form name against FrmDeviceChannel's Name.
        If WindowsEditVisibility = False Then
            For Each child_form As Form In System.Windows.Forms.Application.OpenForms

                If child_form.Name = FrmDeviceChannel.Name Then
                    If child_form.Visible = True Then
                        WindowsEditVisibility = True
                    End If
                End If
            Next
        End If

        ' When no editing window is visible and this form is disabled (after an add or delete),
        ' control order is renumbered, chart tracks are reloaded, and the rows are rebuilt, in
        ' that order, so the grids show the renumbered channels. The form is then re-enabled.
        ' While an editing window is visible, this form stays disabled.
        If Not WindowsEditVisibility Then
            If Me.Enabled = False Then
                Dim [iDB] As Integer = CalibrationWindowLoader.GetActiveWindowIndex()

                ' A negative window index skips the reload, but the form is still re-enabled.
                If [iDB] >= 0 Then
                    CalibrationWindowLoader.RenumberControlOrder(iDB)
                    DisplayState.DisplayForms(iDB).RealTimeStripChartObject.ReloadTracks(True, DisplayState.FormStates(iDB).Multiple_Track)
                    LoadRows()
                End If
                Me.Enabled = True
            End If
        Else
            If Me.Enabled = True Then
                Me.Enabled = False
            End If
        End If


        ' Chiudo la maschera nel caso in cui l'utente comanda il cambio del set
        If DisplayState.BoolSetSlaveDevice_isSent = True Or DisplayState.IsRightToLeft = True Then Me.Close()
    End Sub

#Region "Aggiunta, cancellazione"

    ''' <summary>
    ''' Edits the graph colour of chart entry indVar through the colour dialog, starting from the
    ''' control's current colour. The index is a ChartList index and is also used as the
    ''' ElementiGrid row index, which holds because rows are added in ChannelEntries order.
    ''' </summary>
    Private Sub ColoreToolStripMenuItem_Click(ByVal indVar As Integer)
        ' Modifica colore valorefondo controllo

        Dim [iDB] As Integer = CalibrationWindowLoader.GetActiveWindowIndex()

        Dim ch As Integer = DisplayState.DisplayForms(iDB).RealTimeStripChartObject.ChannelEntries.Item(indVar).ChannelNumber
        Dim flDBDISOCCUPATO As Boolean = False
        Dim ctrl As CtrlWinClass = CalibrationWindowLoader.FindControlByChannel(CType(iDB, Short), ch, flDBDISOCCUPATO)

        If Not indVar < 0 Then
            ColoreCMD.Color = GetNETColorFromInt(ctrl.GraphColor)
            ColoreCMD.SolidColorOnly = True
            ' CanRaiseErrorMSG is forced to True only while the dialog is open, and its previous
            ' value is restored afterwards.
            Dim OldCanRaiseErrorMSG As Boolean = MdiController.CanRaiseErrorMSG
            MdiController.CanRaiseErrorMSG = True

            ColoreCMD.ShowDialog(frmMDI)
            MdiController.CanRaiseErrorMSG = OldCanRaiseErrorMSG

            ' Colours are compared as integers. Only a real change updates the control, repaints
            ' the button cell, and triggers a display reload, so cancelling or choosing the same
            ' colour leaves everything as it was.
            If ctrl.GraphColor <> GetIntColorFromNET(ColoreCMD.Color) Then
                ctrl.GraphColor = GetIntColorFromNET(ColoreCMD.Color)

                CType(ElementiGrid.Rows(indVar).Cells("ColourC"), DataGridViewButtonCell).Style.BackColor = ColoreCMD.Color
                DisplayState.DisplayForms(iDB).ReLoadSubImageAfterChange(True)

            End If
        End If

    End Sub

    ''' <summary>
    ''' SuperGrid counterpart of the colour dialog. The new colour comes from the grid cell, so only
    ''' the control and the display are updated; no grid cell is repainted here.
    ''' </summary>
    Private Sub ChangeColor(ByVal indVar As Integer, ByVal colorFromGrid As Color)
        ' Modifica colore valore sfondo controllo
        Dim [iDB] As Integer = CalibrationWindowLoader.GetActiveWindowIndex()
        Dim ch As Integer = DisplayState.DisplayForms(iDB).RealTimeStripChartObject.ChannelEntries.Item(indVar).ChannelNumber
        Dim flDBDISOCCUPATO As Boolean = False
        Dim ctrl As CtrlWinClass = CalibrationWindowLoader.FindControlByChannel(CType(iDB, Short), ch, flDBDISOCCUPATO)

        If Not indVar < 0 Then
            If ctrl.GraphColor <> GetIntColorFromNET(colorFromGrid) Then
                ctrl.GraphColor = GetIntColorFromNET(colorFromGrid)
                DisplayState.DisplayForms(iDB).ReLoadSubImageAfterChange(True)

            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Commits the current cell as soon as it becomes dirty. Without this, a checkbox click in the
    ''' DataGridView would only raise CellValueChanged when the cell is left. The form is disabled
    ''' during the commit and then set back to its earlier state. A failed commit is only logged.
    ''' </summary>
    Private Sub ElementiGrid_CurrentCellDirtyStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElementiGrid.CurrentCellDirtyStateChanged
        If DBDataGridView_caricamento_finito Then
            If CType(sender, DBDataGridView).IsCurrentCellDirty = True Then
                Dim wasEnabled As Boolean = Me.Enabled
                Me.Enabled = False
                Try
                    CType(sender, DBDataGridView).CommitEdit(DataGridViewDataErrorContexts.Commit)
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
                Me.Enabled = wasEnabled
            End If

        End If

    End Sub

    ''' <summary>
    ''' Delete is usable only when at least one row, but not every row, is selected. With 3 rows,
    ''' selecting 2 enables it and selecting 3 disables it, so this button can never empty the
    ''' chart.
    ''' </summary>
    Private Sub ElementiGrid_RowsChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles ElementiGrid.SelectionChanged
        Delete.Enabled = 0 < Me.ElementiGrid.SelectedRows.Count And Me.ElementiGrid.Rows.Count > Me.ElementiGrid.SelectedRows.Count
    End Sub

    ''' <summary>
    ''' The form is disabled before a strip-chart channel is added. The timer re-enables it and
    ''' reloads the rows once no editing window is visible.
    ''' </summary>
    Private Sub AggiungiLegenda_cmd_Click(sender As System.Object, e As System.EventArgs) Handles AddMeasure.Click
        Me.Enabled = False
        Dim [iDB] As Integer = CalibrationWindowLoader.GetActiveWindowIndex()

        DisplayState.DisplayForms(iDB).AddChannel(TypeChannel.StripChart)
    End Sub

    ''' <summary>
    ''' Same flow as adding a measure, with the TheRest channel type.
    ''' </summary>
    Private Sub AggiungiGrandezzaDaIndirizzoMemoria_cmd_Click(sender As System.Object, e As System.EventArgs) Handles AddMemoryAddress.Click
        Me.Enabled = False
        Dim [iDB] As Integer = CalibrationWindowLoader.GetActiveWindowIndex()

        DisplayState.DisplayForms(iDB).AddChannel(TypeChannel.TheRest)
    End Sub

    ''' <summary>
    ''' The form is disabled first. It stays disabled after LoadRows, so the next timer tick
    ''' renumbers, reloads the tracks, rebuilds the rows again, and re-enables the form.
    ''' </summary>
    Private Sub EliminaMisura_cmd_Click(sender As System.Object, e As System.EventArgs) Handles Delete.Click
        Me.Enabled = False
        Dim [iDB] As Integer = CalibrationWindowLoader.GetActiveWindowIndex()

        ' Every cached control is deselected, so that afterwards only the rows picked in the grid
        ' are marked Selected when DeleteMeasure is called.
        For Each ctrl As CtrlWinClass In DisplayState.ControlCache(iDB).Values
            ctrl.Selected = False
        Next

        Dim lstChannelToRemove As New List(Of String)

        ' Each selected row's index is used as the ChartList index. Its control's collection key
        ' is stored, and keys are resolved against the cache only after all rows have been read.
        For Each row As DataGridViewRow In ElementiGrid.SelectedRows
            Dim ch As Integer = DisplayState.DisplayForms(iDB).RealTimeStripChartObject.ChannelEntries.Item(row.Index).ChannelNumber
            Dim flDBDISOCCUPATO As Boolean
            Dim ctrl As CtrlWinClass = CalibrationWindowLoader.FindControlByChannel(CType(iDB, Short), ch, flDBDISOCCUPATO)

            lstChannelToRemove.Add(ctrl.MyKeyInCollection)
        Next

        ' For each key, only the first cached control with that key is marked Selected, because of
        ' Exit For.
        For Each chMyKeyInCollection As String In lstChannelToRemove
            For Each ctrl As CtrlWinClass In DisplayState.ControlCache(iDB).Values

                If ctrl.MyKeyInCollection = chMyKeyInCollection Then
                    ctrl.Selected = True
                    Exit For
                End If
            Next
        Next

        DisplayState.DisplayForms(iDB).DeleteMeasure()

        LoadRows()

    End Sub

    Private Sub ElementiGrid_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
    End Sub

    ''' <summary>
    ''' Reacts only to clicks on data rows after loading has finished. The colour column opens the
    ''' colour dialog, the properties column selects that channel's control, and clicks on any other
    ''' column do nothing.
    ''' </summary>
    Private Sub ElementiGrid_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles ElementiGrid.CellClick
        'Verifico se è stata cliccata una colonna che mi interessa per selezionare le grandezze
        If Not DBDataGridView_caricamento_finito OrElse e.RowIndex < 0 Then Exit Sub
        Dim Clicked_column As Integer = e.ColumnIndex

        Dim EsequiAction As Boolean
        EsequiAction = Clicked_column = ElementiGrid.Columns("ColourC").Index
        If EsequiAction Then
            ' The chart index comes from the hidden index cell, not from e.RowIndex.
            Dim IndiceBase0ChartList As Integer = CInt(Me.ElementiGrid.Rows(e.RowIndex).Cells("IndiceBase0ChartList").Value)
            ColoreToolStripMenuItem_Click(IndiceBase0ChartList)
        Else
            EsequiAction = Clicked_column = ElementiGrid.Columns("PropertiesC").Index
            If EsequiAction Then
                Dim IndiceBase0ChartList As Integer = CInt(Me.ElementiGrid.Rows(e.RowIndex).Cells("IndiceBase0ChartList").Value)
                Dim [iDB] As Integer = CalibrationWindowLoader.GetActiveWindowIndex()

                Dim ch As Integer = DisplayState.DisplayForms(iDB).RealTimeStripChartObject.ChannelEntries.Item(IndiceBase0ChartList).ChannelNumber
                Dim flDBDISOCCUPATO As Boolean = False
                Dim ctrl As CtrlWinClass = CalibrationWindowLoader.FindControlByChannel(CType(iDB, Short), ch, flDBDISOCCUPATO)

                ' Selects exactly one control: the one whose collection key matches this channel's
                ' control. Every other control is deselected. The current window is then cleared,
                ' the selected-variables list is emptied, and display_Grafici is run with
                ' SamplingChanged.
                For Each ctrlx As CtrlWinClass In DisplayState.ControlCache(iDB).Values
                    ctrlx.Selected = ctrlx.MyKeyInCollection = ctrl.MyKeyInCollection
                Next
                DisplayWindowManager.CurrentWindow = Nothing

                DisplayState.DisplayForms(iDB).LstVarGrafici_Selected_str.Clear()
                DisplayState.DisplayForms(iDB).display_Grafici(enumTypeRequestInStartstop.SamplingChanged, True)

            Else

            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies a typed minimum or maximum for the DataGridView. Both limits are read from the row
    ''' so that the new value can be checked against the other one.
    ''' </summary>
    Private Sub ElementiGrid_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles ElementiGrid.CellEndEdit
        If Not DBDataGridView_caricamento_finito Then Exit Sub
        Dim [iDB] As Integer = CalibrationWindowLoader.GetActiveWindowIndex()
        Dim min, max As Double

        Try
            ' A comma is turned into a dot because Val only accepts "." as the decimal point.
            ' "1,5" becomes "1.5" and gives 1.5. Val stops at the first character it cannot parse
            ' and returns 0 for text with no leading number. If reading throws, the value stays 0.
            Dim t As String = CStr(ElementiGrid.Rows(e.RowIndex).Cells("MinimumC").Value).Replace(",", ".")
            min = Val(t)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        Try
            Dim t As String = CStr(ElementiGrid.Rows(e.RowIndex).Cells("MaximumC").Value).Replace(",", ".")
            max = Val(t)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        Dim indVar As Integer = CInt(ElementiGrid.Rows(e.RowIndex).Cells("IndiceBase0ChartList").Value)
        Dim ch As Integer = DisplayState.DisplayForms(iDB).RealTimeStripChartObject.ChannelEntries.Item(indVar).ChannelNumber
        Dim flDBDISOCCUPATO As Boolean = False
        Dim ctrl As CtrlWinClass = CalibrationWindowLoader.FindControlByChannel(CType(iDB, Short), ch, flDBDISOCCUPATO)

        Dim Clicked_column As Integer = e.ColumnIndex
        Dim EsequiAction As Boolean
        EsequiAction = Clicked_column = ElementiGrid.Columns("MinimumC").Index
        If EsequiAction Then
            ' The new limit is kept only if the minimum is strictly below the maximum. With
            ' minimum "10" and maximum "5", 10 < 5 fails and nothing is stored.
            If min < max Then
                If Not ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled = min Then
                    ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled = min
                    DisplayState.DisplayForms(iDB).ReLoadSubImageAfterChange(True)
                End If
            End If
            ' The cell is always rewritten from the control. Rejected or unparsable input
            ' therefore reverts to the stored limit, and accepted input is shown in the control's
            ' CustomFormat.
            ElementiGrid.Rows(e.RowIndex).Cells("MinimumC").Value = NUM_to_STRINGA_formato(ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled, ctrl.CustomFormat)
        Else
            EsequiAction = Clicked_column = ElementiGrid.Columns("MaximumC").Index
            If EsequiAction Then
                If min < max Then
                    If Not ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled = max Then
                        ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled = max
                        DisplayState.DisplayForms(iDB).ReLoadSubImageAfterChange(True)
                    End If
                End If
                ElementiGrid.Rows(e.RowIndex).Cells("MaximumC").Value = NUM_to_STRINGA_formato(ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled, ctrl.CustomFormat)
            Else

            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the checkbox columns of the DataGridView: align, left axis, right axis, automatic
    ''' minimum, and automatic maximum. Each column updates only its matching control property, and
    ''' only when the value differs. The display is reloaded after each real change.
    ''' </summary>
    Private Sub ElementiGrid_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles ElementiGrid.CellValueChanged
        If Not DBDataGridView_caricamento_finito Then Exit Sub
        Dim [iDB] As Integer = CalibrationWindowLoader.GetActiveWindowIndex()
        Dim indVar As Integer = CInt(ElementiGrid.Rows(e.RowIndex).Cells("IndiceBase0ChartList").Value)
        Dim ch As Integer = DisplayState.DisplayForms(iDB).RealTimeStripChartObject.ChannelEntries.Item(indVar).ChannelNumber
        Dim flDBDISOCCUPATO As Boolean = False
        Dim ctrl As CtrlWinClass = CalibrationWindowLoader.FindControlByChannel(CType(iDB, Short), ch, flDBDISOCCUPATO)

        Dim Clicked_column As Integer = e.ColumnIndex
        Dim EsequiAction As Boolean
        EsequiAction = Clicked_column = ElementiGrid.Columns("AlignC").Index
        If EsequiAction Then
            ' Turning alignment on copies the database limits into the control, shows them, and
            ' locks both limit cells in grey. Turning it off only unlocks them and keeps the
            ' current limits. Writing the limit cells raises this event again for the minimum and
            ' maximum columns, which have no branch here, so that nested call does nothing.
            If ctrl.AlignToDB <> CBool(ElementiGrid.Rows(e.RowIndex).Cells("AlignC").Value) Then
                ctrl.AlignToDB = CBool(ElementiGrid.Rows(e.RowIndex).Cells("AlignC").Value)
                DisplayState.DisplayForms(iDB).ReLoadSubImageAfterChange(True)
                'Se la grandezza è allineata al DB allora forzo lingManuale e lingAutomatico ai valori min e max in DB e non faccio editare
                If ctrl.AlignToDB Then
                    ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled = ctrl.DtbLimMinimum_ING_scaled
                    ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled = ctrl.DtbLimMaximum_ING_scaled
                    ElementiGrid.Rows(e.RowIndex).Cells("MinimumC").Value = NUM_to_STRINGA_formato(ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled, ctrl.CustomFormat)
                    ElementiGrid.Rows(e.RowIndex).Cells("MaximumC").Value = NUM_to_STRINGA_formato(ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled, ctrl.CustomFormat)
                    ElementiGrid.Rows(e.RowIndex).Cells("MinimumC").ReadOnly = True
                    ElementiGrid.Rows(e.RowIndex).Cells("MinimumC").Style.BackColor = Color.Gray
                    ElementiGrid.Rows(e.RowIndex).Cells("MaximumC").ReadOnly = True
                    ElementiGrid.Rows(e.RowIndex).Cells("MaximumC").Style.BackColor = Color.Gray
                Else
                    ElementiGrid.Rows(e.RowIndex).Cells("MinimumC").ReadOnly = False
                    ElementiGrid.Rows(e.RowIndex).Cells("MinimumC").Style.BackColor = Color.White
                    ElementiGrid.Rows(e.RowIndex).Cells("MaximumC").ReadOnly = False
                    ElementiGrid.Rows(e.RowIndex).Cells("MaximumC").Style.BackColor = Color.White
                End If
            End If
        Else
            EsequiAction = Clicked_column = ElementiGrid.Columns("LeftaxisC").Index
            If EsequiAction Then
                If ctrl.LeftAxisIsVisible <> CBool(ElementiGrid.Rows(e.RowIndex).Cells("LeftaxisC").Value) Then
                    ctrl.LeftAxisIsVisible = CBool(ElementiGrid.Rows(e.RowIndex).Cells("LeftaxisC").Value)
                    DisplayState.DisplayForms(iDB).ReLoadSubImageAfterChange(True)
                End If
            Else
                EsequiAction = Clicked_column = ElementiGrid.Columns("RightaxisC").Index
                If EsequiAction Then
                    If ctrl.RightAxisIsVisible <> CBool(ElementiGrid.Rows(e.RowIndex).Cells("RightaxisC").Value) Then
                        ctrl.RightAxisIsVisible = CBool(ElementiGrid.Rows(e.RowIndex).Cells("RightaxisC").Value)
                        DisplayState.DisplayForms(iDB).ReLoadSubImageAfterChange(True)
                    End If
                Else
                    EsequiAction = Clicked_column = ElementiGrid.Columns("AutomaticAxisMinimumValue").Index
                    If EsequiAction Then
                        If ctrl.GraphAutomaticMinimum <> CBool(ElementiGrid.Rows(e.RowIndex).Cells("AutomaticAxisMinimumValue").Value) Then
                            ctrl.GraphAutomaticMinimum = CBool(ElementiGrid.Rows(e.RowIndex).Cells("AutomaticAxisMinimumValue").Value)
                            DisplayState.DisplayForms(iDB).ReLoadSubImageAfterChange(True)
                        End If
                    Else
                        EsequiAction = Clicked_column = ElementiGrid.Columns("AutomaticAxisMaximumValue").Index
                        If EsequiAction Then
                            If ctrl.GraphAutomaticMaximum <> CBool(ElementiGrid.Rows(e.RowIndex).Cells("AutomaticAxisMaximumValue").Value) Then
                                ctrl.GraphAutomaticMaximum = CBool(ElementiGrid.Rows(e.RowIndex).Cells("AutomaticAxisMaximumValue").Value)
                                DisplayState.DisplayForms(iDB).ReLoadSubImageAfterChange(True)
                            End If
                        Else

                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles value changes in every SuperGrid column, dispatched by column index: colour, align,
    ''' left axis, right axis, automatic minimum, automatic maximum, then minimum and maximum.
    ''' Unlike the DataGridView, the limit edits are applied here rather than on end of edit. The
    ''' control is found through the row's hidden ChartList index.
    ''' </summary>
    Private Sub DBDataGridView2_SelectionChanged(ByVal sender As System.Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridCellValueChangedEventArgs) Handles ElementSuperGrid.CellValueChanged
        If Not DBDataGridView_caricamento_finito Then Exit Sub
        Dim min, max As Double
        Dim iDB As Integer = CalibrationWindowLoader.GetActiveWindowIndex()
        Dim GridWinCha As gridPro.SuperGridControl = CType(sender, gridPro.SuperGridControl)
        Dim grdRow As gridPro.GridRow = CType(GridWinCha.PrimaryGrid.Rows(e.GridCell.RowIndex), gridPro.GridRow)
        Dim indVar As Integer = CInt(grdRow.Cells("IndiceBase0ChartListCS").Value)
        Dim ch As Integer = DisplayState.DisplayForms(iDB).RealTimeStripChartObject.ChannelEntries.Item(indVar).ChannelNumber
        Dim flDBDISOCCUPATO As Boolean = False
        Dim Ctrl As CtrlWinClass = CalibrationWindowLoader.FindControlByChannel(CType(iDB, Short), ch, flDBDISOCCUPATO)

        Dim EsequiAction As Boolean
        EsequiAction = e.GridCell.ColumnIndex = GridWinCha.PrimaryGrid.Columns("ColourCS").ColumnIndex
        If EsequiAction Then
            ' The cell value is a Color, set either by the fill or by the grid's colour editor.
            ' ChangeColor compares it to the control's colour.
            ChangeColor(indVar, CType(grdRow.Cells("ColourCS").Value, Color))
        Else
            EsequiAction = e.GridCell.ColumnIndex = GridWinCha.PrimaryGrid.Columns("AlignCS").ColumnIndex
            If EsequiAction Then
                ' Same alignment rule as in the DataGridView. Enabling alignment forces the
                ' database limits and locks the limit cells in grey; disabling it only unlocks
                ' them.
                If Ctrl.AlignToDB <> CBool(grdRow.Cells("AlignCS").Value) Then
                    Ctrl.AlignToDB = CBool(grdRow.Cells("AlignCS").Value)
                    DisplayState.DisplayForms(iDB).ReLoadSubImageAfterChange(True)
                    'Se la grandezza è allineata al DB allora forzo lingManuale e lingAutomatico ai valori min e max in DB e non faccio editare
                    If Ctrl.AlignToDB Then
                        Ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled = Ctrl.DtbLimMinimum_ING_scaled
                        Ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled = Ctrl.DtbLimMaximum_ING_scaled
                        grdRow.Cells("MinimumCS").Value = NUM_to_STRINGA_formato(Ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled, Ctrl.CustomFormat)
                        grdRow.Cells("MaximumCS").Value = NUM_to_STRINGA_formato(Ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled, Ctrl.CustomFormat)
                        grdRow.Cells("MinimumCS").ReadOnly = True
                        grdRow.Cells("MinimumCS").CellStyles.Default.Background.Color1 = Color.Gray
                        grdRow.Cells("MaximumCS").ReadOnly = True
                        grdRow.Cells("MaximumCS").CellStyles.Default.Background.Color1 = Color.Gray
                    Else
                        grdRow.Cells("MinimumCS").ReadOnly = False
                        grdRow.Cells("MinimumCS").CellStyles.Default.Background.Color1 = Color.White
                        grdRow.Cells("MaximumCS").ReadOnly = False
                        grdRow.Cells("MaximumCS").CellStyles.Default.Background.Color1 = Color.White


                    End If
                End If
            Else
                EsequiAction = e.GridCell.ColumnIndex = GridWinCha.PrimaryGrid.Columns("LeftaxisCS").ColumnIndex
                If EsequiAction Then
                    If Ctrl.LeftAxisIsVisible <> CBool(grdRow.Cells("LeftaxisCS").Value) Then
                        Ctrl.LeftAxisIsVisible = CBool(grdRow.Cells("LeftaxisCS").Value)
                        DisplayState.DisplayForms(iDB).ReLoadSubImageAfterChange(True)

                    End If
                Else
                    EsequiAction = e.GridCell.ColumnIndex = GridWinCha.PrimaryGrid.Columns("RightaxisCS").ColumnIndex
                    If EsequiAction Then
                        If Ctrl.RightAxisIsVisible <> CBool(grdRow.Cells("RightaxisCS").Value) Then
                            Ctrl.RightAxisIsVisible = CBool(grdRow.Cells("RightaxisCS").Value)
                            DisplayState.DisplayForms(iDB).ReLoadSubImageAfterChange(True)

                        End If
                    Else
                        EsequiAction = e.GridCell.ColumnIndex = GridWinCha.PrimaryGrid.Columns("AutomaticAxisMinimumValueCS").ColumnIndex
                        If EsequiAction Then
                            If Ctrl.GraphAutomaticMinimum <> CBool(grdRow.Cells("AutomaticAxisMinimumValueCS").Value) Then
                                Ctrl.GraphAutomaticMinimum = CBool(grdRow.Cells("AutomaticAxisMinimumValueCS").Value)

                                DisplayState.DisplayForms(iDB).ReLoadSubImageAfterChange(True)
                            End If
                        Else
                            EsequiAction = e.GridCell.ColumnIndex = GridWinCha.PrimaryGrid.Columns("AutomaticAxisMaximumValueCS").ColumnIndex
                            If EsequiAction Then
                                If Ctrl.GraphAutomaticMaximum <> CBool(grdRow.Cells("AutomaticAxisMaximumValueCS").Value) Then
                                    Ctrl.GraphAutomaticMaximum = CBool(grdRow.Cells("AutomaticAxisMaximumValueCS").Value)
                                    DisplayState.DisplayForms(iDB).ReLoadSubImageAfterChange(True)

                                End If
                            Else
                                EsequiAction = e.GridCell.ColumnIndex = GridWinCha.PrimaryGrid.Columns("MinimumCS").ColumnIndex
                                If EsequiAction Then
                                    ' Both limits are parsed with the same comma-to-dot and Val
                                    ' rules as in CellEndEdit. The minimum is stored only if it is
                                    ' strictly below the maximum, and the cell is then rewritten
                                    ' from the control so that rejected input reverts.
                                    Try
                                        Dim t As String = CStr(grdRow.Cells("MinimumCS").Value).Replace(",", ".")
                                        min = Val(t)
                                    Catch ex As Exception
                                        SuperDebugPrint(ex.Message)
                                    End Try

                                    Try
                                        Dim t As String = CStr(grdRow.Cells("MaximumCS").Value).Replace(",", ".")
                                        max = Val(t)
                                    Catch ex As Exception
                                        SuperDebugPrint(ex.Message)
                                    End Try
                                    If min < max Then
                                        If Not Ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled = min Then
                                            Ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled = min

                                            DisplayState.DisplayForms(iDB).ReLoadSubImageAfterChange(True)
                                        End If
                                    End If
                                    grdRow.Cells("MinimumCS").Value = NUM_to_STRINGA_formato(Ctrl.Custom_TEXTCONTROL_LimMinimum_ING_scaled, Ctrl.CustomFormat)
                                Else
                                    EsequiAction = e.GridCell.ColumnIndex = GridWinCha.PrimaryGrid.Columns("MaximumCS").ColumnIndex
                                    If EsequiAction Then
                                        ' Mirror of the minimum branch. The maximum is stored only
                                        ' if the parsed minimum is below it, and the cell always
                                        ' shows the control's stored maximum afterwards.
                                        Try
                                            Dim t As String = CStr(grdRow.Cells("MinimumCS").Value).Replace(",", ".")
                                            min = Val(t)
                                        Catch ex As Exception
                                            SuperDebugPrint(ex.Message)
                                        End Try

                                        Try
                                            Dim t As String = CStr(grdRow.Cells("MaximumCS").Value).Replace(",", ".")
                                            max = Val(t)
                                        Catch ex As Exception
                                            SuperDebugPrint(ex.Message)
                                        End Try
                                        If min < max Then
                                            If Not Ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled = max Then
                                                Ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled = max

                                                DisplayState.DisplayForms(iDB).ReLoadSubImageAfterChange(True)
                                            End If
                                        End If
                                        grdRow.Cells("MaximumCS").Value = NUM_to_STRINGA_formato(Ctrl.Custom_TEXTCONTROL_LimMaximum_ING_scaled, Ctrl.CustomFormat)
                                    Else

                                    End If
                                End If
                            End If
                        End If
                    End If

                End If
            End If

        End If
    End Sub

    Private Sub DBDataGridView2_CellValidated(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridCellValidatedEventArgs) Handles ElementSuperGrid.CellValidated


    End Sub

    Private Sub ElementSuperGrid_Click(sender As Object, e As EventArgs) Handles ElementSuperGrid.Click

    End Sub

    ''' <summary>
    ''' Button editor for the SuperGrid properties column. Its click selects the clicked row's
    ''' control exactly as a click on the properties column of ElementiGrid does.
    ''' </summary>
    Private Class ColumnPropertiesEditor
        Inherits GridButtonXEditControl

        Public Overrides Sub InitializeContext(cell As GridCell, style As CellVisualStyle)
            MyBase.InitializeContext(cell, style)
        End Sub

        Private Sub MyEditControl_Click(sender As Object, e As EventArgs) Handles MyBase.Click
            ' The chart index comes from the hidden index cell of the row that owns this editor.
            ' The steps below match the properties branch of ElementiGrid_CellClick: select only
            ' this control, clear the current window and the selected-variables list, and call
            ' display_Grafici.
            Dim IndiceBase0ChartList = CInt(Me.EditorCell.GridRow.Cells("IndiceBase0ChartListCS").Value)
            Dim [iDB] As Integer = CalibrationWindowLoader.GetActiveWindowIndex()

            Dim ch As Integer = DisplayState.DisplayForms(iDB).RealTimeStripChartObject.ChannelEntries.Item(IndiceBase0ChartList).ChannelNumber
            Dim flDBDISOCCUPATO As Boolean = False
            Dim ctrl As CtrlWinClass = CalibrationWindowLoader.FindControlByChannel(CType(iDB, Short), ch, flDBDISOCCUPATO)

            For Each ctrlx As CtrlWinClass In DisplayState.ControlCache(iDB).Values
                ctrlx.Selected = ctrlx.MyKeyInCollection = ctrl.MyKeyInCollection
            Next
            DisplayWindowManager.CurrentWindow = Nothing

            DisplayState.DisplayForms(iDB).LstVarGrafici_Selected_str.Clear()
            DisplayState.DisplayForms(iDB).display_Grafici(enumTypeRequestInStartstop.SamplingChanged, True)

        End Sub
    End Class

End Class
End Namespace
