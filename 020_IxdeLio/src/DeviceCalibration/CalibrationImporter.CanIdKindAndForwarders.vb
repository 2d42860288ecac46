' Gives the editor's callers a fixed set of entry points. Most public members here only forward to
' another routine, and several names often reach the same target: three names call
' SalvataggioDescrittore, three call EndGridEdit and two call ClearSuperGridSelection. The module
' also holds the CanIdKind numbering, the correction-type list, and flags and positions that
' panels set and read across a rebind. The two PasteRows overloads copy clipboard text cell by
' cell into a grid, and RunAutomaticValidation gates the ELF check on device and session state.
Imports DeviceContext
Imports DeviceEditorControlRegistry
Imports IxdeLio
Imports GallaNor.CommonModuleAC

Namespace DeviceCalibration
''' <summary>
''' The members of the editor's function module that its callers use and the other pieces lack.
''' </summary>
Partial Module CalibrationImporter

    ''' <summary>
    ''' The CAN ids of the CAN_Id table: base ids PC to ECU and ECU to PC, of the application and
    ''' of the kernel. The other names are the same four ids as the form's code calls them.
    ''' </summary>
    Public Enum CanIdKind
        ''' <summary>
        ''' The four base members take 0 to 3, and every later member equals one of them. Because of
        ''' that, ToString on such a value is not guaranteed to return the base name.
        ''' </summary>
        ToEcu_App_CAN_Id = 0
        ToEcu_Kernel_CAN_Id = 1
        App_CAN_Id = 2
        Kernel_CAN_Id = 3
        ''' <summary>
        ''' Aliases compare equal to their base. For example, EcuApp = ToEcu_App_CAN_Id is True
        ''' because both are 0.
        ''' </summary>
        AppBaseToEcu = ToEcu_App_CAN_Id
        BaseToEcuApp = ToEcu_App_CAN_Id
        EcuApp = ToEcu_App_CAN_Id
        App_PhysicalCanIdToEcu = ToEcu_App_CAN_Id
        BaseToEcuKernel = ToEcu_Kernel_CAN_Id
        EcuKernel = ToEcu_Kernel_CAN_Id
        Kernel_Base_TxToEcu_CAN_Id = ToEcu_Kernel_CAN_Id
        ''' <summary>
        ''' Local_Can_Id is 1, the same value as ToEcu_Kernel_CAN_Id.
        ''' </summary>
        Local_Can_Id = ToEcu_Kernel_CAN_Id
        AppCanBaseIdToPc = App_CAN_Id
        AppBaseToPc = App_CAN_Id
        BaseToPcApp = App_CAN_Id
        App_PhysicalCanIdToPc = App_CAN_Id
        ''' <summary>
        ''' Kernel is 2, the same value as App_CAN_Id, while KernelId further down is 3.
        ''' </summary>
        Kernel = App_CAN_Id
        BaseToPcKernel = Kernel_CAN_Id
        PcKernel = Kernel_CAN_Id
        Kernel_Base_RxToPC_CAN_Id = Kernel_CAN_Id
        ''' <summary>
        ''' End_To_End_Destination_Id is 3, the same value as Kernel_CAN_Id.
        ''' </summary>
        End_To_End_Destination_Id = Kernel_CAN_Id
        KernelId = Kernel_CAN_Id
    End Enum

    ''' <summary>
    ''' The correction types offered for a channel, by name.
    ''' </summary>
    Public CorrectionTypes As New List(Of String)

    Public ReadOnly Property CorrectionTypeNames As List(Of String)
        Get
            ' This returns the CorrectionTypes object itself rather than a copy, so anything a
            ' caller adds through this property lands in CorrectionTypes.
            Return CorrectionTypes
        End Get
    End Property

    ''' <summary>
    ''' One-shot requests and positions the panels hand each other across a rebind.
    ''' </summary>
    Public CuboidsDataToLoad As Boolean
    Public LayoutApplied As Boolean
    Public ScriptMenuRebuildPending As Boolean
    Public ScrollToBottomPending As Boolean
    ''' <summary>
    ''' A value of -1 means no position is pending. The three positions start there, and the Boolean
    ''' requests start False.
    ''' </summary>
    Public NavigatorPositionToSelectAfter As Integer = -1
    Public PendingPosition As Integer = -1
    Public SavedRecordPosition As Integer = -1

    Public Sub ApplyColumnStyle(ByVal target As DataGridViewColumn, ByVal source As DataGridViewColumn)
        CopyColumnSettings(target, source)
    End Sub

    Public Sub ApplyFieldSettings(ByVal MyDatatable As DataTable, ByVal ObjectName As String)
        SaveInheritableFieldSettings(MyDatatable, ObjectName)
    End Sub

    Public Sub UnCheckTextItemsForExportationToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        OnUncheckTextItemsClick(sender, e)
    End Sub

    Public Sub RecalculateSelectedRow(ByVal tableName As String, ByVal navigator As BindingNavigator, ByVal prefix As String)
        ValidateSelectedRow(tableName, navigator, prefix)
    End Sub

    Public Sub GetElfSymbolRange(ByVal descriptorName As String, ByRef minAddress As Long, ByRef maxAddress As Long, ByRef found As Boolean)
        GetCalibrationAddressRange(descriptorName, minAddress, maxAddress, found)
    End Sub

    Public Sub CalibrationSharedAxes_build_Content_Codice()
        LoadSharedAxes()
    End Sub

    Public Sub LoadVirtualChannels()
        RefreshVirtualChannels()
    End Sub

    Public Sub LoadCalibrationLists()
        ' InitializeCalibration reaches InitializeDeviceEditor through this name.
        InitializeDeviceEditor()
    End Sub

    Public Sub Settings_Load_Virtual_Channels()
        EnsureVirtualChannelsFieldSettings()
    End Sub

    Public Sub RefillChannelsGrid(ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl)
        ' The grid argument is not read, and BindChannelsData takes no arguments.
        BindChannelsData()
    End Sub

    Public Sub RefreshActiveDescriptorInfo()
        ' RefreshDiscrepancyState and ImpostoTrend also reach this same call.
        SalvataggioDescrittore()
    End Sub

    Public Sub RefreshAfterImport()
        UpdateChangeFlagAndRefresh()
    End Sub

    Public Sub ReleaseSuperGridEditLock(ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl)
        EndGridEdit(grid)
    End Sub

    Public Sub ResetIncrementsBound()
        ' ResetCalibrationViews calls this among its first steps, before any view is disposed.
        ControlRegistry.EditorFlagIncrementsBound = False
    End Sub

    Public Sub EnableValuesViewButtons()
        SetValuesControlsEnabled(True)
    End Sub

    Public Sub UpdateSaveChangeAccess()
        ' The save controls end up enabled exactly when the device's LogicallyDeclaredChangeFlag
        ' is True.
        SetSaveControlsEnabled(ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag)
    End Sub

    ''' <summary>
    ''' Deleting and validating limits is offered only when the descriptor has limits.
    ''' </summary>
    Public Sub SetLimitsPresent(ByVal present As Boolean)
        ' GetLimits() is dereferenced without a null check, so this may run only while the limits
        ' view exists.
        ControlRegistry.GetLimits().DeleteLimitsButton.Visible = present
        ControlRegistry.GetLimits().Limits_Pulsante_validazione.Visible = present
    End Sub

    Public Sub FormatGrid(ByVal grid As DataGridView)
        ' The second argument is the grid's Parent, which is Nothing for a grid not yet placed in
        ' a container.
        ConfigureColumns(grid, grid.Parent)
    End Sub

    Public Sub FixVerticalScrollBar(ByVal grid As DataGridView)
        ' This only forces a layout pass on the grid. Nothing else is changed.
        grid.PerformLayout()
    End Sub

    ''' <summary>
    ''' Pastes the clipboard's rows (tab-separated cells) into the grid from its current cell on.
    ''' </summary>
    Public Sub PasteRows(ByVal e As String, ByVal m As DataGridView, ByVal context As CalibrationContext)
        ' The routine exits unchanged when no cell is current or the clipboard holds no text. The
        ' e and context arguments are not read.
        If m.CurrentCell Is Nothing OrElse Not Clipboard.ContainsText() Then Exit Sub
        Dim r As Integer = m.CurrentCell.RowIndex
        ' CR characters are removed before splitting on LF, so CRLF and LF text both give one
        ' entry per line. For example, "1<tab>2 CRLF 3<tab>4 CRLF" yields "1<tab>2", "3<tab>4" and
        ' a trailing "".
        For Each line As String In Clipboard.GetText().Replace(vbCr, "").Split(CChar(vbLf))
            ' Continue For also skips the r increment, so an empty line uses up no grid row. Lines
            ' beyond the last row are dropped.
            If line = "" OrElse r >= m.Rows.Count Then Continue For
            ' Each pasted line starts again at the current cell's column.
            Dim c As Integer = m.CurrentCell.ColumnIndex
            For Each value As String In line.Split(CChar(vbTab))
                ' Cells past the last column or in read-only columns are skipped but still advance
                ' c, so later values stay in their own columns. For example, "a<tab>b<tab>c"
                ' pasted at column 1 of a three-column grid writes a and b and drops c.
                If c < m.Columns.Count AndAlso Not m.Columns(c).ReadOnly Then m.Rows(r).Cells(c).Value = value
                c += 1
            Next
            r += 1
        Next
    End Sub

    ''' <summary>
    ''' This applies the same line and column rules as the DataGridView overload, starting at the
    ''' SuperGrid's active cell.
    ''' </summary>
    Public Sub PasteRows(ByVal e As String, ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl, ByVal context As CalibrationContext)
        Dim active As DevComponents.DotNetBar.SuperGrid.GridCell = grid.PrimaryGrid.ActiveCell
        If active Is Nothing OrElse Not Clipboard.ContainsText() Then Exit Sub
        Dim r As Integer = active.RowIndex
        For Each line As String In Clipboard.GetText().Replace(vbCr, "").Split(CChar(vbLf))
            If line = "" OrElse r >= grid.PrimaryGrid.Rows.Count Then Continue For
            Dim c As Integer = active.ColumnIndex
            For Each value As String In line.Split(CChar(vbTab))
                ' CType throws if the entry at index r is not a GridRow.
                If c < grid.PrimaryGrid.Columns.Count AndAlso Not grid.PrimaryGrid.Columns(c).ReadOnly Then CType(grid.PrimaryGrid.Rows(r), DevComponents.DotNetBar.SuperGrid.GridRow).Cells(c).Value = value
                c += 1
            Next
            r += 1
        Next
    End Sub

    Public Sub RefreshSections()
        RefreshCalibrations()
    End Sub

    Public Sub RefreshParameters()
        RefreshSignals()
    End Sub

    Public Sub SaveSuperGridState(ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl)
        PushSuperGridState(grid)
    End Sub

    Public Sub ClearGridSelection(ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl)
        ClearSuperGridSelection(grid)
    End Sub

    Public Sub PulisciSelezioneMultiCell(ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl)
        ClearSuperGridSelection(grid)
    End Sub

    Public Function TestExtensionAlreadyInUse(ByVal CurrentExtension As String, ByVal Extension As String) As Boolean
        Return IsExtensionUsed(CurrentExtension, Extension)
    End Function

    Public Function CalibrationIsPresentAndMemoryMapBinExtensionIsUsed(ByVal CurrentExtension As String, ByVal Extension As String) As Boolean
        Return HasConflictingExtension(CurrentExtension, Extension)
    End Function

    Public Function ExpandSizeCalculation(ByVal row As DataRow, ByRef size As Long) As Boolean
        ' The result is returned unchanged, and size is passed ByRef, so the callee can change the
        ' caller's variable.
        Return CalibrationSizeDoesNotFit(row, size)
    End Function

    Public Function StandardDataGridViewKeyDownNoAppCopyPaste(ByVal grid As DataGridView, ByVal keyArgs As KeyEventArgs) As Integer
        Return HandleGridKeyDown(grid, keyArgs)
    End Function

    Public Function MorphedTastoPremutoInDataGridView(ByVal grid As DataGridView, ByVal keyArgs As KeyEventArgs) As Integer
        Return HandleGridKeyDown(grid, keyArgs)
    End Function

    Public Sub SincronizzaElencoCampiDefaultTabella(ByVal MyDatatable As DataTable, ByVal ObjectName As String)
        SaveInheritableFieldSettings(MyDatatable, ObjectName)
    End Sub

    Public Sub ApplyTextBoxKeyToDataRow(ByVal valueBox As TextBox, ByVal keyArgs As KeyEventArgs, ByVal dataRow As DataRow)
        BindElementOfTextboxControlToDataRow(valueBox, keyArgs, dataRow)
    End Sub

    Public Sub SaveSuperGridColumnWidths(ByVal pFormName As String, ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl)
        StoreColumnWidths(pFormName, grid)
    End Sub

    Public Sub StoreColumnWidth(ByVal pFormName As String, ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl)
        StoreColumnWidths(pFormName, grid)
    End Sub

    Public Function GetVisibleRowIndex() As Integer
        Return GetCurrentChannelIndex()
    End Function

    Public Sub RefreshDiscrepancyState()
        SalvataggioDescrittore()
    End Sub

    Public Sub ImpostoTrend()
        SalvataggioDescrittore()
    End Sub

    ''' <summary>
    ''' Commits the cell being edited in a bound grid to its row.
    ''' </summary>
    Public Sub EndGridEdit(ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl)
        Dim source As BindingSource = TryCast(grid.PrimaryGrid.DataSource, BindingSource)
        ' Only a BindingSource data source is committed. With any other data source, or none, this
        ' does nothing.
        If source IsNot Nothing Then source.EndEdit()
    End Sub

    Public Sub DataGridView_EndEdit(ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl)
        EndGridEdit(grid)
    End Sub

    Public Sub DisabilitaEventiRowChanged_DataGridArray(ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl)
        EndGridEdit(grid)
    End Sub

    ''' <summary>
    ''' Takes the error colour off the selected cells.
    ''' </summary>
    Public Sub CleanErrorOnSelectedCellRange(ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl)
        For Each cell As DevComponents.DotNetBar.SuperGrid.GridCell In grid.PrimaryGrid.GetSelectedCells()
            ' Setting Color1 to Color.Empty drops the cell's own background colour. Only cells
            ' returned as selected are touched.
            cell.CellStyles.Default.Background.Color1 = Color.Empty
        Next
    End Sub

    Public Sub RestoreArrayColorSchema(ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl)
        ' This only repaints the grid. No colours are reset here.
        grid.Refresh()
    End Sub

    Public Sub SetAllFieldsOfDataGridView(ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl)
        ApplyColumnLayout(grid, grid.Parent)
    End Sub

    Public Sub SetTextCursorPosition(ByVal box As ToolStripTextBox)
        ' This puts the caret after the last character. For example, with text "12.5",
        ' SelectionStart becomes 4.
        box.SelectionStart = box.Text.Length
    End Sub

    Public Sub FillSelectedRowLists(ByVal tableName As String, ByVal navigator As BindingNavigator, ByVal prefix As String)
        ' All three arguments are ignored.
        RefreshValuesGroups()
    End Sub

    Public Sub InitializeCalibrationView()
        ' This only clears LayoutApplied. The other flags and positions keep their values.
        LayoutApplied = False
    End Sub

    ''' <summary>
    ''' Validates the device against its ELF when automatic validation is on for this session.
    ''' </summary>
    Public Sub RunAutomaticValidation()
        ' Both conditions must hold: the device is ElfOriented and the session flag is on. If
        ' either is False, the call does nothing.
        If ActiveDevice.CurrentDevice.ElfOriented AndAlso Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag Then
            Dim valid As Boolean
            ElfSymbolValidation.ElfValidationWorkflow.ValidateActiveElf(False, "", valid)
        End If
    End Sub

    Public Sub InitializeValidations()
        ' AzzeraValidazioni runs first, so whatever the automatic validation records afterwards is
        ' not wiped by it.
        ActiveDevice.CurrentDevice.AzzeraValidazioni()
        RunAutomaticValidation()
    End Sub

    Public Sub RefreshGridAfterDelete()
        UpdateChangeFlagAndRefresh()
    End Sub

    Public Sub RefreshValuesScript()
        UpdateChangeFlagAndRefresh()
    End Sub

    Public Sub RefreshValueList()
        ShowCalibrationValues()
    End Sub

    Public Sub AggiornaFlussoGUIDopoAggiuntaVarMem(ByVal counter As ImportCounter)
        ' The same five calibration tables are always passed with the caller's counter, and the
        ' change flag refresh follows.
        RefreshChangedTables(New List(Of String)(New String() {"CalibrationValues", "CalibrationCurves", "CalibrationSharedAxes", "CalibrationMaps", "CalibrationCuboids"}), counter)
        UpdateChangeFlagAndRefresh()
    End Sub

    Public Sub AggiornaInterfacciaGraficaDopoImportGrossoValoriSuTabella()
        UpdateChangeFlagAndRefresh()
    End Sub

    Public Sub ApplyContextSensitiveFlag()
        UpdateDescriptorButtons()
    End Sub

    ''' <summary>
    ''' Tells the other tools that the device changed.
    ''' </summary>
    Public Sub FrmMain_DeviceTreeView_RefreshTree()
        ' Three reload requests go out in this order: display, calibration, memory.
        ECTDeviceChangeNotification.ReloadRequest_To_Display()
        ECTDeviceChangeNotification.ReloadRequest_To_Calibration()
        ECTDeviceChangeNotification.ReloadRequest_To_Memory()
    End Sub

End Module
End Namespace
