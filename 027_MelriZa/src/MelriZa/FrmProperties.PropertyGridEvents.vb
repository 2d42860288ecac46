' Attaches shared event handlers to the property grids of the properties form, resizes the grid on
' the selected tab, and tears the grids and tabs down. AddPropertyPageHandlers gives a grid
' uniform row heights and seven handlers. Those handlers do nothing while _isInitialized is set or
' when InUse rejects the row. Otherwise they run the cell's value or command action, or validate
' and push the edited values back when the current display window has selected items.
' EliminaContenitoriProperty raises _isInitialized and WaitPlease while it removes everything,
' which keeps the handlers silent during teardown.
Imports DevComponents.DotNetBar
Imports Nevron.Chart
Imports ValsaLix.Class_UtilitySC
Imports TalvaLor
Imports LandaVik.CLS_DB_SB2.ABSOLUTEVALUE
Imports LandaVik.CLS_DB_SB2
Imports ECTDbClassLibrary
Imports ECTColorPicker
Imports ECTSCLibrary
Imports ECTSCLibrary.Class_UtilitySC
Imports DevComponents.Instrumentation
Imports LandaVik.Class_UtilitySB2
Imports IxneLor.Class_ClassiUtilityAC

Imports GallaNor
Imports LandaVik.CLS_DB_SB2.LOGICIDAGGIUNTIVI.LOGICADAGGIUNTIVA2
Imports LandaVik.CLS_DB_SB2.VARIABLE_ITEM

Imports LandaVik.CLS_DB_SB2.CONDIZIONELIBERA
Imports LandaVik.CLS_DB_SB2.USER_PLC_SETTINGS

Namespace MelriZa
Partial Public Class FrmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    ''' <summary>
    ''' Only rows present at call time get the minimum height; rows added later keep the grid
    ''' default. The height is 1.4 times the font line height, so a 13-pixel line gives CInt(18.2) =
    ''' 18. Each call adds another copy of every handler, so a grid passed twice fires each handler
    ''' twice per event.
    ''' </summary>
    Public Sub AddPropertyPageHandlers(LocalGrid As DBDataGridView)
        Dim Contarighe As Integer
        For Contarighe = 0 To LocalGrid.RowCount - 1
            LocalGrid.Rows(Contarighe).MinimumHeight = CInt(LocalGrid.Font.GetHeight * 1.4)
        Next
        AddHandler LocalGrid.CellClick, AddressOf OnGridCellClick
        AddHandler LocalGrid.CellEnter, AddressOf OnGridCellEnter
        AddHandler LocalGrid.KeyDown, AddressOf OnGridKeyDown
        AddHandler LocalGrid.CellLeave, AddressOf OnGridCellLeave
        AddHandler LocalGrid.CellValidating, AddressOf OnGridCellValidating
        AddHandler LocalGrid.CellEndEdit, AddressOf OnGridCellEndEdit
        AddHandler LocalGrid.CurrentCellDirtyStateChanged, AddressOf OnGridDirtyStateChanged
    End Sub

    ''' <summary>
    ''' A click runs only the command action. The value action runs when the cell is entered, which
    ''' normally happens before the click arrives.
    ''' </summary>
    Private Sub OnGridCellClick(sender As Object, e As DataGridViewCellEventArgs)
        If _isInitialized Then
            Exit Sub
        End If
        Dim mybg As DBDataGridView
        mybg = CType(sender, DBDataGridView)
        If Not InUse(mybg, e.RowIndex) Then
            Exit Sub
        End If
        AzioneSuPulsanteGriglia_Comando(mybg, e.RowIndex, e.ColumnIndex)
    End Sub

    ''' <summary>
    ''' Enter runs the value action and then the command action on the current cell, in that order,
    ''' combining what CellEnter and CellClick do separately. The CurrentRow check covers a grid
    ''' with no current row, where CurrentRow is Nothing.
    ''' </summary>
    Private Sub OnGridKeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        If _isInitialized Then
            Exit Sub
        End If
        Dim mybg As DBDataGridView
        mybg = CType(sender, DBDataGridView)
        If mybg.CurrentRow Is Nothing Then
            Exit Sub
        End If
        If Not InUse(mybg, mybg.CurrentRow.Index) Then
            Exit Sub
        End If
        If e.KeyCode = Keys.Enter Then
            AzioneSuCellaGriglia_Valore(mybg, mybg.CurrentRow.Index, mybg.CurrentCell.ColumnIndex)
            AzioneSuPulsanteGriglia_Comando(mybg, mybg.CurrentRow.Index, mybg.CurrentCell.ColumnIndex)

        End If
    End Sub

    ''' <summary>
    ''' Entering a cell only prepares its value. The command action waits for a click or the Enter
    ''' key.
    ''' </summary>
    Private Sub OnGridCellEnter(sender As Object, e As DataGridViewCellEventArgs)
        If _isInitialized Then
            Exit Sub
        End If
        Dim mybg As DBDataGridView
        mybg = CType(sender, DBDataGridView)
        If Not InUse(mybg, e.RowIndex) Then
            Exit Sub
        End If
        AzioneSuCellaGriglia_Valore(mybg, e.RowIndex, e.ColumnIndex)
    End Sub

    ''' <summary>
    ''' SyncroOK is a local whose result is discarded, so leaving a cell cannot stop focus from
    ''' moving. Unlike CellEndEdit, this handler also does nothing while WaitPlease is set.
    ''' </summary>
    Private Sub OnGridCellLeave(sender As Object, e As DataGridViewCellEventArgs)
        Dim SyncroOK As Boolean

        If _isInitialized Then
            Exit Sub
        End If
        If WaitPlease Then
            Exit Sub
        End If
        Dim mybg As DBDataGridView
        mybg = CType(sender, DBDataGridView)
        If Not InUse(mybg, e.RowIndex) Then
            Exit Sub
        End If
        ' Validation and write-back happen only when the current display window has at least one
        ' selected item. The selection is read through
        ' DisplayWindowManager.CurrentWindow.windowindex, while the window passed on comes from
        ' GetActiveWindowIndex.
        If AppState.DisplayState.DisplayForms(DisplayControl.DisplayWindowManager.CurrentWindow.windowindex).CountSelected() > 0 Then
            Validazione(ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex(), SyncroOK)
            Aggiorna_ControdaModificare_Da_Interfaccia_Properties(ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex())
        End If
    End Sub

    ''' <summary>
    ''' Repeats the CellLeave work after an edit is committed, but without the WaitPlease check.
    ''' </summary>
    Private Sub OnGridCellEndEdit(sender As Object, e As DataGridViewCellEventArgs)
        If _isInitialized Then
            Exit Sub
        End If
        Dim mybg As DBDataGridView
        mybg = CType(sender, DBDataGridView)
        If Not InUse(mybg, e.RowIndex) Then
            Exit Sub
        End If
        Dim SyncroOK As Boolean
        If AppState.DisplayState.DisplayForms(DisplayControl.DisplayWindowManager.CurrentWindow.windowindex).CountSelected() > 0 Then
            Validazione(ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex(), SyncroOK)
            Aggiorna_ControdaModificare_Da_Interfaccia_Properties(ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex())
        End If
    End Sub

    ''' <summary>
    ''' Passes e.Cancel where the other handlers pass a throwaway local. If Validazione writes
    ''' through that parameter by reference, its result decides whether the grid keeps the user in
    ''' the cell. The write-back on the next line runs either way.
    ''' </summary>
    Private Sub OnGridCellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs)
        If _isInitialized Then
            Exit Sub
        End If
        If WaitPlease Then
            Exit Sub
        End If
        Dim mybg As DBDataGridView
        mybg = CType(sender, DBDataGridView)
        If Not InUse(mybg, e.RowIndex) Then
            Exit Sub
        End If

        If AppState.DisplayState.DisplayForms(DisplayControl.DisplayWindowManager.CurrentWindow.windowindex).CountSelected() > 0 Then
            Validazione(ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex(), e.Cancel)
            Aggiorna_ControdaModificare_Da_Interfaccia_Properties(ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex())
        End If


    End Sub

    ''' <summary>
    ''' apply_command is disabled while the current cell holds an uncommitted edit. It is enabled
    ''' again once the grid reports the cell clean, for example after the edit is committed or
    ''' cancelled.
    ''' </summary>
    Private Sub OnGridDirtyStateChanged(sender As Object, e As EventArgs)
        If _isInitialized Then
            Exit Sub
        End If
        Dim mybg As DBDataGridView
        mybg = CType(sender, DBDataGridView)
        If mybg.IsCurrentCellDirty Then
            _isCellDirty = True
        Else
            _isCellDirty = False
        End If
        apply_command.Enabled = Not _isCellDirty
    End Sub






    ''' <summary>
    ''' Does nothing when no window is active (index below zero). The tab's Name picks the grid to
    ''' resize; unknown names and grids that are Nothing are skipped. Any exception is only printed
    ''' through SuperDebugPrint, so a failed resize never reaches the caller.
    ''' </summary>
    Public Sub RisistemaColonne()
        Dim namel As String

        If ControlConfiguration.CalibrationWindowLoader.GetActiveWindowIndex() < 0 Then
            Exit Sub
        End If

        Try
            ' Both comparisons are always evaluated because And does not short-circuit; neither
            ' can throw, so the result is the same as AndAlso.
            If Prop.SelectedIndex >= 0 And Prop.SelectedIndex < Prop.TabPages.Count Then
                namel = Prop.TabPages(Prop.SelectedIndex).Name
                Select Case namel
                    Case "MainSettings"

                        If GeneralGrid Is Nothing Then
                        Else
                            ' Row headers are sized first, then every column is fitted to all of
                            ' its cells including the header. The other tab cases repeat this same
                            ' pattern on their own grid.
                            GeneralGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
                            GeneralGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
                        End If

                    Case "Scaling"

                        If ScalingGrid Is Nothing Then
                        Else
                            ScalingGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
                            ScalingGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
                        End If

                    Case "Look"
                        If ColorGrid Is Nothing Then
                        Else
                            ColorGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
                            ColorGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
                        End If

                    Case "Led"
                        If BitGrid Is Nothing Then
                        Else
                            BitGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
                            BitGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
                        End If
                    Case "Gauge"
                        If _gaugeGrid Is Nothing Then
                        Else

                            _gaugeGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
                            _gaugeGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
                        End If
                    Case "Pot"
                        If CalibrationGrid Is Nothing Then
                        Else
                            CalibrationGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
                            CalibrationGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
                        End If
                    Case "Command"
                        If CommandGrid Is Nothing Then
                        Else
                            CommandGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
                            CommandGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
                        End If
                    Case "CustomSliderSettingsP"
                        If SliderGrid Is Nothing Then
                        Else
                            SliderGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
                            SliderGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
                        End If
                End Select
            End If

        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try



    End Sub

    ''' <summary>
    ''' _isInitialized makes every grid handler exit early during removal. WaitPlease is saved,
    ''' forced on, and then restored to its earlier value. _isInitialized, however, always ends as
    ''' False, whatever it was before the call.
    ''' </summary>
    Public Sub EliminaContenitoriProperty()
        Dim Kk As Integer
        Dim KMulti As Integer

        _isInitialized = True
        Dim waitb As Boolean

        waitb = WaitPlease
        WaitPlease = True
        ' The grids are only taken out of the form's control collection; nothing here disposes
        ' them or detaches their handlers.
        Me.Controls.Remove(GeneralGrid)
        Me.Controls.Remove(ScalingGrid)
        Me.Controls.Remove(ColorGrid)
        Me.Controls.Remove(BitGrid)
        Me.Controls.Remove(_gaugeGrid)
        Me.Controls.Remove(CalibrationGrid)
        Me.Controls.Remove(CommandGrid)
        Me.Controls.Remove(SliderGrid)
        If Prop.TabPages.Count > 0 Then
            Kk = Prop.TabPages.Count
            ' Pages are removed from the last index down so the indices still to be removed stay
            ' valid. With three pages this calls RemoveAt(2), RemoveAt(1), RemoveAt(0).
            For KMulti = Kk To 1 Step -1
                Prop.TabPages.RemoveAt(KMulti - 1)

            Next

        End If
        WaitPlease = waitb

        _isInitialized = False
    End Sub

    ''' <summary>
    ''' Decides whether an event on a row should be handled. A header cell reports row index -1,
    ''' which gives False, as do an empty grid and a hidden row. Any other index is assumed to lie
    ''' within Rows.
    ''' </summary>
    Public Function InUse(dg As DBDataGridView, rindex As Integer) As Boolean
        If rindex < 0 Then
            Return False
        End If
        If dg.Rows.Count = 0 Then
            Return False
        End If
        If Not dg.Rows(rindex).Visible Then
            Return False
        End If
        Return True
    End Function
End Class
End Namespace
