' Binds a DataTable to the SymbolNames grid, shapes its columns from LegalNamesList, and marks in
' red each cell of a listed column whose name fails the check, keeping those cells in
' m_contaErrori. CaricaDati binds the table and configures the columns. GridErrorChecker rebuilds
' the error list through RecordConErroreNome, and ShowCheckResult sets the BarErrori scroll bar
' and LabelErrori from that list. The grid handlers run this pair again after edits, check-box
' commits, key handling and visibility changes. BarErrori and CellEnter both map a 1-based bar
' position onto the list, so the list must be rebuilt whenever rows move.
Imports LandaVik.StringModule
Imports LandaVik.DataSetUtilitiesModule
Imports GallaNor.CommonModuleAC
Imports IxneLor.FormAndControlModule
Imports BRISATIXDbClassLibrary.IxdeLioSharedFunctionsModule
Imports BRISATIXDbClassLibrary.CymeTix
Imports DeviceEditorControlRegistry
Imports DeviceCalibration
Imports DeviceContext

Namespace IxdeLio
Public Class CheckNameFormat
#Region "Private data"
    ''' <summary>
    ''' True only while ShowCheckResult is setting the bar and label; ShowCheckResult itself and the
    ''' edit, enter, validate, key and visibility handlers do nothing while it is set.
    ''' </summary>
    Private m_bAlreadyFindingErrors As Boolean
    ''' <summary>
    ''' One flag per grid column, indexed by column index and set by SetColumnProperties: True for
    ''' columns matched in LegalNamesList. GridErrorChecker reads it, so it must be resized whenever
    ''' the column count changes.
    ''' </summary>
    Private m_bRightColumns As Boolean()
    ''' <summary>
    ''' Row and column of the last cell entered, written by CellEnter and reset to 0 by
    ''' ShowCheckResult.
    ''' </summary>
    Private m_CurrentRowIndex As Integer
    Private m_CurrentColumnIndex As Integer
    ''' <summary>
    ''' Index of the last listed check-box column; RecordConErroreNome reads that cell of each row
    ''' as the export flag. It keeps its previous value, 0 at first, when SetColumnProperties finds
    ''' no such column.
    ''' </summary>
    Private m_ExportableType As Integer
    ''' <summary>
    ''' Failing cells in the order GridErrorChecker finds them: column by column, top to bottom
    ''' within each column. Entry k in this list is bar value k+1 in BarErrori.
    ''' </summary>
    Private m_contaErrori As List(Of CellPosition)
    ''' <summary>
    ''' Latest context menu built by the right-click handler, disposed when the next one replaces
    ''' it.
    ''' </summary>
    Private m_ContextMenu As ContextMenuStrip
#End Region

#Region "Public data"
    ''' <summary>
    ''' While True, ShowCheckResult does not raise the notification and the grid handlers skip their
    ''' checks; the constructor sets it and the caller must clear it once loading ends.
    ''' </summary>
    Public InFaseDiCaricamento As Boolean
    ''' <summary>
    ''' Table bound by CaricaDati; the header-click sort rewrites its rows in place.
    ''' </summary>
    Public Tabella As System.Data.DataTable
    ''' <summary>
    ''' Must be assigned before CaricaDati, SetColumnProperties or SetColumnDisplayIndex, which run
    ''' UBound over it; columns whose name appears here are shown and checked, others are hidden.
    ''' </summary>
    Public LegalNamesList() As LegalNames
    ''' <summary>
    ''' -1 turns the master rule off. Otherwise a failing name in any other column is accepted when
    ''' this column holds a value in the same row.
    ''' </summary>
    Public MasterColumnIndex As Integer
    ''' <summary>
    ''' Only checkFormEmptyNotAllowed keeps an empty name from passing through the empty-name rule;
    ''' none and checkFormEmptyAllowed both let it pass.
    ''' </summary>
    Public Enum Checktypeenum
        none
        checkFormEmptyNotAllowed
        checkFormEmptyAllowed
    End Enum
    ''' <summary>
    ''' Describes one grid column; SetColumnProperties matches Name against the column name and
    ''' stores a copy of the entry in the column Tag.
    ''' </summary>
    Public Structure LegalNames
        Dim Name As String
        Dim Unique As Boolean
        Dim InterfaceName As String
        Dim Editable As Boolean
        Dim CheckType As Checktypeenum
        Dim DisplayIndex As Integer
    End Structure
    ''' <summary>
    ''' Raised by ShowCheckResult and by the header sort, each time only while InFaseDiCaricamento
    ''' is False.
    ''' </summary>
    Public Event NotificainUILaSituazioneDelleValidazioni()
    ''' <summary>
    ''' Grid coordinates of one failing cell.
    ''' </summary>
    Private Structure CellPosition

        Dim RowIndex As Integer
        Dim ColumnIndex As Integer
    End Structure
#End Region

#Region "Initialization"
    ''' <summary>
    ''' Creates the error list before InitializeComponent, loads the form texts under the key
    ''' frmASAP2, and starts in loading mode with the master rule off.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        m_contaErrori = New List(Of CellPosition)
        InitializeComponent()

        SymbolNames.RowTemplate.Height = ControlRegistry.ColumnCount

        CalibrationImporter.ApplyTabOrderScheme(Me)

        Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, Me, "frmASAP2", True)
        InFaseDiCaricamento = True
        ' Gives m_bRightColumns a first element so it is never Nothing; SetColumnProperties later
        ' sizes it to one flag per column.
        ReDim m_bRightColumns(0)

        Me.MasterColumnIndex = -1
    End Sub
    ''' <summary>
    ''' Wires the handlers that do the checking. AddHandler does not skip duplicates, so calls must
    ''' alternate with DetachHandlers; BarErrori_Scroll detaches and then reattaches around its own
    ''' cell change.
    ''' </summary>
    Public Sub AttachHandlers()
        AddHandler SymbolNames.CurrentCellDirtyStateChanged, AddressOf SymbolNames_CurrentCellDirtyStateChanged
        AddHandler SymbolNames.CellValueChanged, AddressOf SymbolNames_CellValueChanged
        AddHandler SymbolNames.CellEnter, AddressOf SymbolNames_CellEnter
        AddHandler SymbolNames.CellValidated, AddressOf SymbolNames_CellValidated
        AddHandler SymbolNames.KeyDown, AddressOf SymbolNames_KeyDown
        AddHandler MyBase.VisibleChanged, AddressOf CheckNameFormat_VisibleChanged
    End Sub
    ''' <summary>
    ''' Removes the same set; handlers declared with Handles (mouse clicks, grid visibility, scroll
    ''' bar) stay active.
    ''' </summary>
    Public Sub DetachHandlers()
        RemoveHandler SymbolNames.CurrentCellDirtyStateChanged, AddressOf SymbolNames_CurrentCellDirtyStateChanged
        RemoveHandler SymbolNames.CellValueChanged, AddressOf SymbolNames_CellValueChanged
        RemoveHandler SymbolNames.CellEnter, AddressOf SymbolNames_CellEnter
        RemoveHandler SymbolNames.CellValidated, AddressOf SymbolNames_CellValidated
        RemoveHandler SymbolNames.KeyDown, AddressOf SymbolNames_KeyDown
        RemoveHandler MyBase.VisibleChanged, AddressOf CheckNameFormat_VisibleChanged
    End Sub
#End Region

#Region "Public methods"
    ''' <summary>
    ''' Binds Tabella through the filter, then configures the columns. Errors are only logged, and
    ''' no check runs here, so GridErrorChecker and ShowCheckResult must follow to show results.
    ''' </summary>
    Public Sub CaricaDati(filtro As String)
        Try
            With SymbolNames

                ' Column generation is on only for the binding call and off afterwards, so later
                ' DataSource changes keep the configured columns instead of adding new ones.
                .AutoGenerateColumns = True
                CollegaTabellaAGriglia_Semplificato(Tabella, SymbolNames, filtro, Nothing)

                .AutoGenerateColumns = False


                SetColumnProperties()
            End With
        Catch ex As Exception
            SuperDebugPrintError(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Count of failing cells as of the last GridErrorChecker run; it does not recheck.
    ''' </summary>
    Public Function ErrorCount() As Integer
        ErrorCount = m_contaErrori.Count
    End Function
    ''' <summary>
    ''' Reads m_contaErrori as it stands, so GridErrorChecker must run first. With 4 errors, the bar
    ''' spans 1 to 4 and starts at 1, and the label reads 1/4. With none, the bar is disabled and
    ''' the label shows 0.
    ''' </summary>
    Public Sub ShowCheckResult()
        If m_bAlreadyFindingErrors Then Exit Sub
        m_bAlreadyFindingErrors = True
        m_CurrentRowIndex = 0
        m_CurrentColumnIndex = 0

        If m_contaErrori.Count > 0 Then
            BarErrori.Minimum = 1
            BarErrori.Maximum = m_contaErrori.Count
            BarErrori.Value = 1
            BarErrori.Enabled = True
            LabelErrori.Text = 1 & "/" & m_contaErrori.Count
        Else
            ' Minimum, Maximum and Value all set to 0 keep the value inside the range while the
            ' bar is disabled.
            BarErrori.Minimum = 0
            BarErrori.Maximum = 0
            BarErrori.Value = 0
            BarErrori.Enabled = False
            LabelErrori.Text = "0"
        End If
        m_bAlreadyFindingErrors = False

        If Not InFaseDiCaricamento Then
            RaiseEvent NotificainUILaSituazioneDelleValidazioni()
        End If
    End Sub
    ''' <summary>
    ''' Moves the current cell to the first error; the label changes only through CellEnter, when
    ''' the handlers are attached and active.
    ''' </summary>
    Public Sub ShowFirstError()

        If m_contaErrori.Count > 0 Then
            BarErrori.Value = 1
            SymbolNames.CurrentCell = SymbolNames.Rows(m_contaErrori(0).RowIndex).Cells(m_contaErrori(0).ColumnIndex)
        End If

    End Sub

    ''' <summary>
    ''' For each grid column, the first LegalNamesList entry with the same name sets its display
    ''' position; unmatched columns keep theirs.
    ''' </summary>
    Public Sub SetColumnDisplayIndex()
        Dim column As DataGridViewColumn
        For Each column In Me.SymbolNames.Columns
            Dim colName As String = column.Name
            For S = 0 To UBound(Me.LegalNamesList)
                If (colName = Me.LegalNamesList(S).Name) Then
                    column.DisplayIndex = Me.LegalNamesList(S).DisplayIndex
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Shapes each column from its first matching LegalNamesList entry: header text, read-only
    ''' state, display position, no sorting, visible, and a back colour of white when editable or
    ''' the system control colour otherwise. Unmatched columns are hidden and flagged, so
    ''' GridErrorChecker skips them.
    ''' </summary>
    Public Sub SetColumnProperties()

        ' ReDim without Preserve clears every flag, so each column counts as unlisted until
        ' matched below.
        ReDim m_bRightColumns(SymbolNames.Columns.Count - 1)

        Dim column As DataGridViewColumn
        Dim tipoColonna As Type

        For Each column In Me.SymbolNames.Columns
            Dim bTrovata As Boolean
            Dim colName As String = column.Name
            bTrovata = False

            For S = 0 To UBound(Me.LegalNamesList)
                If (colName = Me.LegalNamesList(S).Name) Then
                    ' Legal Column
                    m_bRightColumns(column.Index) = True
                    column.HeaderText = Me.LegalNamesList(S).InterfaceName
                    column.ReadOnly = Not Me.LegalNamesList(S).Editable
                    column.DisplayIndex = Me.LegalNamesList(S).DisplayIndex


                    ' Header clicks do not sort the grid view; ColumnHeaderMouseClick sorts
                    ' Tabella itself after confirmation.
                    column.SortMode = DataGridViewColumnSortMode.NotSortable
                    If column.Visible = False Then
                        column.Visible = True
                    End If
                    ' This back colour is the baseline that RecordConErroreNome restores on cells
                    ' that pass, so it must be set before checking.
                    If Me.LegalNamesList(S).Editable Then
                        column.DefaultCellStyle.BackColor = System.Drawing.Color.White
                    Else
                        column.DefaultCellStyle.BackColor = SystemColors.Control
                    End If

                    tipoColonna = column.GetType()

                    ' Compared by type name; when several listed columns are check boxes, the last
                    ' one wins.
                    If tipoColonna.Name = "DataGridViewCheckBoxColumn" Then
                        m_ExportableType = column.Index
                    End If

                    ' RecordConErroreNome reads CheckType from this boxed copy of the entry.
                    column.Tag = LegalNamesList(S)

                    bTrovata = True
                    Exit For
                End If
            Next S

            If bTrovata = False Then ' colonna non prevista
                m_bRightColumns(column.Index) = False
                If column.Visible = True Then
                    column.Visible = False
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds m_contaErrori and recolours cells. The outer variable Row walks column indexes and
    ''' the inner Column walks row indexes, and they are passed to RecordConErroreNome as (row,
    ''' column). Example: with listed columns 1 and 3 and two rows, the cells are visited as (0,1),
    ''' (1,1), (0,3), (1,3).
    ''' </summary>
    Public Sub GridErrorChecker()
        Dim firstRow, lastRow As Integer
        Dim firstColumn, lastColumn As Integer

        Dim Row, Column As Integer
        firstRow = 0
        lastRow = SymbolNames.Columns.Count - 1
        firstColumn = 0
        lastColumn = SymbolNames.Rows.Count - 1

        ' Clearing first means each run reflects only the current grid; cells are appended as they
        ' fail.
        m_contaErrori.Clear()
        For Row = firstRow To lastRow
            ' Unlisted columns are neither checked nor recoloured.
            If m_bRightColumns(Row) Then ' Legal column
                For Column = firstColumn To lastColumn
                    If RecordConErroreNome(Column, Row) Then
                    End If
                Next Column
            End If
        Next Row
    End Sub
    ''' <summary>
    ''' Returns True and records the cell when its name counts as an error; otherwise it restores
    ''' the column back colour and returns False. Example: with MasterColumnIndex 0, a failing name
    ''' in column 2 and A1 in column 0 of that row, the cell passes; with column 0 empty, it turns
    ''' red.
    ''' </summary>
    Public Function RecordConErroreNome(ByVal IndiceRiga As Integer, ByVal IndiceColonna As Integer) As Boolean
        Try

            Dim NomeSimbolo As String
            NomeSimbolo = StringaNonNull(SymbolNames.Rows(IndiceRiga).Cells(IndiceColonna).Value)

            Dim currentExportable As Boolean
            Dim isEmptyAllowed As Boolean = False


            ' A column without a Tag keeps isEmptyAllowed False.
            If SymbolNames.Columns(IndiceColonna).Tag Is Nothing Then


            Else
                Dim colTag As Object = SymbolNames.Columns(IndiceColonna).Tag
                Dim validLegalColType As LegalNames = CType(colTag, LegalNames)
                isEmptyAllowed = validLegalColType.CheckType <> Checktypeenum.checkFormEmptyNotAllowed
            End If

            ' A flag cell that is no check box (the table has no check-box column) leaves the row
            ' exported; an empty flag counts as not exported, as the export takes only true flags.
            Dim flagCell As DataGridViewCheckBoxCell = TryCast(SymbolNames.Rows(IndiceRiga).Cells(m_ExportableType), DataGridViewCheckBoxCell)
            currentExportable = flagCell Is Nothing OrElse (Not IsDBNull(flagCell.Value) AndAlso CBool(flagCell.Value))

            Dim NomeSbagliato As Boolean = False

            ' Any one of these conditions accepts the cell: NomeErrato returns False, an empty
            ' name where empty is allowed, or an unexported row while EditorFlagIgnoreUnexportedNames is set.
            If Not NomeErrato(NomeSimbolo) Or (NomeSimbolo = "" And isEmptyAllowed) Or (Not currentExportable And ControlRegistry.EditorFlagIgnoreUnexportedNames) Then
                ' Here True marks a cell that passes.
                NomeSbagliato = True
            Else
                ' Only a cell rejected by all three tests gets here; with MasterColumnIndex at -1,
                ' NomeSbagliato stays False and the cell is an error.
                If MasterColumnIndex > -1 Then
                    NomeSbagliato = Not IndiceColonna = MasterColumnIndex And StringaNonNull(SymbolNames.Rows(IndiceRiga).Cells(MasterColumnIndex).Value) <> ""
                End If
            End If

            If NomeSbagliato Then
                ' Only cells whose colour differs from the column default are reset, which removes
                ' an earlier red mark and leaves other cells untouched.
                If SymbolNames.Rows(IndiceRiga).Cells(IndiceColonna).Style.BackColor <> SymbolNames.Columns(IndiceColonna).DefaultCellStyle.BackColor Then
                    SymbolNames.Rows(IndiceRiga).Cells(IndiceColonna).Style.BackColor = SymbolNames.Columns(IndiceColonna).DefaultCellStyle.BackColor
                End If

                RecordConErroreNome = False
            Else
                Dim record As New CellPosition
                record.RowIndex = IndiceRiga
                record.ColumnIndex = IndiceColonna
                m_contaErrori.Add(record)

                SymbolNames.Rows(IndiceRiga).Cells(IndiceColonna).Style.BackColor = System.Drawing.Color.Red
                RecordConErroreNome = True
            End If


        Catch ex As Exception
            SuperDebugPrintError(ex.Message)
            ' An exception makes the result True; whether the cell was listed depends on how far
            ' the code had run.
            RecordConErroreNome = True
        End Try
    End Function
#End Region

#Region "UI Events"
    ''' <summary>
    ''' Jumps to the error at the bar position. Handlers are detached so that setting CurrentCell
    ''' does not run CellEnter, which would write the bar and label again; they are reattached after
    ''' the Try even when the jump fails. Example: bar value 3 of 5 selects m_contaErrori(2), and
    ''' the label reads 3/5.
    ''' </summary>
    Private Sub BarErrori_Scroll(sender As Object, e As System.Windows.Forms.ScrollEventArgs) Handles BarErrori.Scroll
        DetachHandlers()
        Try
            Dim row As Integer
            Dim col As Integer
            ' The bar counts from 1 while the list index starts at 0.
            Dim index As Integer = CInt(BarErrori.Value) - 1
            With m_contaErrori(index)
                row = .RowIndex
                col = .ColumnIndex
            End With

            SymbolNames.CurrentCell = SymbolNames.Rows(row).Cells(col)

            LabelErrori.Text = BarErrori.Value & "/" & BarErrori.Maximum

        Catch ex As Exception
            SuperDebugPrintError(ex.Message)
        End Try

        AttachHandlers()
    End Sub
    ''' <summary>
    ''' On a right click over a data cell of the Exportable or Open column, builds a fresh context
    ''' menu whose items call CalibrationImporter handlers.
    ''' </summary>
    Private Sub SymbolNames_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles SymbolNames.MouseClick

        If (e.Button = Windows.Forms.MouseButtons.Right) Then
            If SymbolNames.Rows.Count > 0 Then

                Dim localPoint As Point
                Dim hitClass As DataGridView.HitTestInfo
                ' The hit test uses the current mouse position converted to grid coordinates, not
                ' the event location.
                localPoint = SymbolNames.PointToClient(New Point(MousePosition.X, MousePosition.Y))
                hitClass = SymbolNames.HitTest(localPoint.X, localPoint.Y)
                SuperDebugPrint(Str(hitClass.RowIndex))
                If hitClass.RowIndex > -1 Then
                    Dim colIndex As Integer
                    colIndex = hitClass.ColumnIndex
                    If colIndex >= 0 Then
                        Select Case SymbolNames.Columns(colIndex).Name
                            Case "Exportable"
                                ' Disposing the previous menu leaves one live menu per control.
                                If m_ContextMenu IsNot Nothing Then m_ContextMenu.Dispose()
                                Dim mnu As New ContextMenuStrip
                                m_ContextMenu = mnu
                                mnu.Items.Clear()

                                mnu.Items.Add(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "COMMAND_CheckAllForExportation", Nothing))
                                AddHandler mnu.Items.Item(mnu.Items.Count - 1).Click, AddressOf CalibrationImporter.HandleGridDisabled
                                mnu.Items.Add(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "COMMAND_UnCheckAllForExportation", Nothing))
                                AddHandler mnu.Items.Item(mnu.Items.Count - 1).Click, AddressOf CalibrationImporter.OnUncheckAllClick

                                ' The text-items entry is added only for tables named Channels or
                                ' CalibrationValues.
                                Select Case Tabella.TableName
                                    Case "Channels", "CalibrationValues"
                                        mnu.Items.Add(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "COMMAND_UnCheckTextItemsForExportation", Nothing))
                                        AddHandler mnu.Items.Item(mnu.Items.Count - 1).Click, AddressOf CalibrationImporter.OnUncheckTextItemsClick
                                    Case Else
                                End Select

                                ' The grid and column name are stored on CalibrationImporter
                                ' before the menu opens.
                                CalibrationImporter.ActiveGrid = SymbolNames
                                CalibrationImporter.ActiveName = "Exportable"
                                mnu.Show(sender, localPoint.X, localPoint.Y)
                            Case "Open"
                                If m_ContextMenu IsNot Nothing Then m_ContextMenu.Dispose()
                                Dim mnu As New ContextMenuStrip
                                m_ContextMenu = mnu
                                mnu.Items.Clear()

                                mnu.Items.Add(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "COMMAND_CheckAllAsOpen", Nothing))
                                AddHandler mnu.Items.Item(mnu.Items.Count - 1).Click, AddressOf CalibrationImporter.HandleGridDisabled
                                mnu.Items.Add(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "COMMAND_UnCheckAllAsOpen", Nothing))
                                AddHandler mnu.Items.Item(mnu.Items.Count - 1).Click, AddressOf CalibrationImporter.OnUncheckAllClick

                                Dim separator As ToolStripItem
                                separator = New ToolStripSeparator
                                mnu.Items.Add(separator)

                                mnu.Items.Add(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "COMMAND_CheckAllSelectedAsOpen", Nothing))
                                AddHandler mnu.Items.Item(mnu.Items.Count - 1).Click, AddressOf CalibrationImporter.HandleGridEnabled
                                mnu.Items.Add(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "COMMAND_UnCheckAllSelectedAsOpen", Nothing))
                                AddHandler mnu.Items.Item(mnu.Items.Count - 1).Click, AddressOf CalibrationImporter.OnUncheckSelectedClick


                                CalibrationImporter.ActiveGrid = SymbolNames
                                CalibrationImporter.ActiveName = "Open"
                                mnu.Show(sender, localPoint.X, localPoint.Y)
                            Case Else
                        End Select
                    End If
                End If
            End If
        End If


    End Sub
    ''' <summary>
    ''' When the active device is ElfOriented and the grid has rows, asks for confirmation with
    ''' message 5 and the column header as parameter. It then sorts Tabella ascending on the
    ''' column's DataPropertyName.
    ''' </summary>
    Private Sub SymbolNames_ColumnHeaderMouseClick(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles SymbolNames.ColumnHeaderMouseClick

        If Not ActiveDevice.CurrentDevice.ElfOriented Then Exit Sub
        If SymbolNames.Rows.Count = 0 Then Exit Sub

        Dim colIndex As Integer
        colIndex = e.ColumnIndex
        Dim s As String
        s = SymbolNames.Columns(colIndex).DataPropertyName
        Dim parameters(0) As String
        parameters(0) = SymbolNames.Columns(colIndex).HeaderText
        Dim n As MsgBoxResult
        n = Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 5, parameters)
        If (n = MsgBoxResult.No) Then
            Exit Sub
        End If

        ' The control stays disabled while Tabella is emptied and refilled from the sorted copy.
        Me.Enabled = False
        Dim TempDT As DataTable
        TempDT = Tabella.Copy()
        CopyTables(Tabella, TempDT, "")
        SortDataTable(TempDT, s, " ASC")
        ' Rows are rewritten in sorted order, so the stored error positions are stale until
        ' GridErrorChecker runs below.
        Tabella.Clear()
        CopyTables(TempDT, Tabella, "")
        ' The device is marked as changed, while AcceptChanges leaves the refilled rows with no
        ' pending row state.
        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
        Tabella.AcceptChanges()
        GridErrorChecker()
        ShowCheckResult()
        If Not InFaseDiCaricamento Then
            RaiseEvent NotificainUILaSituazioneDelleValidazioni()
        End If
        Me.Enabled = True
    End Sub
    ''' <summary>
    ''' For the Exportable and Open check boxes, the edit is committed at once, so CellValueChanged
    ''' fires on the click instead of when the cell is left.
    ''' </summary>
    Private Sub SymbolNames_CurrentCellDirtyStateChanged(sender As Object, e As System.EventArgs)
        If ControlRegistry.EditorFlagExportPagesReady Then
            If Not InFaseDiCaricamento And Not m_bAlreadyFindingErrors Then
                If SymbolNames.Columns(SymbolNames.CurrentCell.ColumnIndex).Name = "Exportable" Or SymbolNames.Columns(SymbolNames.CurrentCell.ColumnIndex).Name = "Open" Then
                    If SymbolNames.IsCurrentCellDirty Then
                        SymbolNames.CommitEdit(DataGridViewDataErrorContexts.Commit)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' A changed export or open flag can change which rows count, so the whole grid is checked
    ''' again; other columns are rechecked in CellValidated.
    ''' </summary>
    Private Sub SymbolNames_CellValueChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        If ControlRegistry.EditorFlagExportPagesReady Then
            If Not InFaseDiCaricamento And Not m_bAlreadyFindingErrors Then
                If SymbolNames.Columns(SymbolNames.CurrentCell.ColumnIndex).Name = "Exportable" Or SymbolNames.Columns(SymbolNames.CurrentCell.ColumnIndex).Name = "Open" Then
                    GridErrorChecker()
                    ShowCheckResult()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Finds the entered cell in the error list by linear search. Example: with errors at (0,2),
    ''' (4,2) and (1,3), entering row 4, column 2 gives index 1, bar value 2 and label 2/3; a cell
    ''' not in the list shows only the count, 3.
    ''' </summary>
    Private Sub SymbolNames_CellEnter(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        If ControlRegistry.EditorFlagExportPagesReady Then
            If Not InFaseDiCaricamento And Not m_bAlreadyFindingErrors Then
                Dim index As Integer
                Dim quantiRecord As Integer
                Dim recordFound As Boolean

                Try
                    m_CurrentRowIndex = e.RowIndex
                    m_CurrentColumnIndex = e.ColumnIndex
                    quantiRecord = m_contaErrori.Count - 1
                    For index = 0 To quantiRecord
                        If m_contaErrori(index).RowIndex = m_CurrentRowIndex And m_contaErrori(index).ColumnIndex = m_CurrentColumnIndex Then
                            recordFound = True
                            Exit For
                        End If
                    Next index
                    If recordFound Then
                        Dim totalErrors1 As Integer
                        totalErrors1 = index + 1
                        BarErrori.Value = totalErrors1
                        LabelErrori.Text = totalErrors1 & "/" & BarErrori.Maximum
                    Else
                        LabelErrori.Text = m_contaErrori.Count
                    End If
                Catch ex As Exception
                    SuperDebugPrintError(ex.Message)
                End Try
            End If

        End If
    End Sub
    ''' <summary>
    ''' Rechecks the whole grid after any cell passes validation, which covers edited names.
    ''' </summary>
    Private Sub SymbolNames_CellValidated(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs)
        If ControlRegistry.EditorFlagExportPagesReady Then
            If Not InFaseDiCaricamento And Not m_bAlreadyFindingErrors Then
                Try
                    GridErrorChecker()
                    ShowCheckResult()
                Catch ex As Exception
                    SuperDebugPrintError(ex.Message)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only a return value of 2 from CalibrationImporter.HandleGridKeyDown triggers a recheck;
    ''' unlike the other handlers, this one does not test EditorFlagExportPagesReady.
    ''' </summary>
    Private Sub SymbolNames_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        Try
            If CalibrationImporter.HandleGridKeyDown(SymbolNames, e) = 2 Then
                If Not InFaseDiCaricamento And Not m_bAlreadyFindingErrors Then
                    GridErrorChecker()
                    ShowCheckResult()
                End If
            End If

        Catch ex As Exception
            SuperDebugPrintError(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Showing or hiding the control reapplies the column setup before rechecking, so
    ''' m_bRightColumns matches the current columns.
    ''' </summary>
    Private Sub CheckNameFormat_VisibleChanged(sender As Object, e As System.EventArgs)
        If ControlRegistry.EditorFlagExportPagesReady Then
            If Not InFaseDiCaricamento And Not m_bAlreadyFindingErrors Then
                SetColumnProperties()
                GridErrorChecker()
                ShowCheckResult()
            End If
        End If
    End Sub
    Private Sub SymbolNames_CellContentClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles SymbolNames.CellContentClick

    End Sub
    ''' <summary>
    ''' Wired with Handles, so it runs even when AttachHandlers has not been called.
    ''' </summary>
    Private Sub SymbolNames_VisibleChanged(sender As Object, e As EventArgs) Handles SymbolNames.VisibleChanged
        SetColumnDisplayIndex()
    End Sub
#End Region

End Class
End Namespace
