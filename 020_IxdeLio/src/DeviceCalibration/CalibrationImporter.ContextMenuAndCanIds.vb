' Builds right-click menus for grid checkbox columns and rescale actions, copies selected
' calibration rows to another calibration type of the same category, reads and writes the CAN id
' columns, maps band indexes to names and rebuilds a row's GroupID from a grid.
' ShowGridContextMenu stores the clicked grid and column in ActiveGrid and ActiveName, which the
' shared click handlers read later. ImportTargetDescriptors snapshots the selection into a
' CalibrationContext, then CopyRowsToChosenDescriptor asks for a target descriptor and adds rows
' to the active device's DataSet. Candidate descriptors come from GetNomiDescrizioneCalibrazioni,
' which uses the same filter as HasMatchingCalibrationType.
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports GallaNor.CommonModuleAC
Imports LandaVik.StringModule
Imports IxneLor.FormAndControlModule
Imports IxdeLio.Generico
Imports ECTDbClassLibrary.CymeTix
Imports DevComponents.DotNetBar.SuperGrid
Imports ECTDbClassLibrary
Imports DeviceContext
Imports DeviceEditorControlRegistry
Imports DeviceEditorHost
Imports ElfSymbolValidation

Namespace DeviceCalibration
Partial Module CalibrationImporter

    ''' <summary>
    ''' Acts only on the right mouse button. A menu is built only when numoftotalofcolonne is above
    ''' zero. messageString picks which checkbox items appear, and controltype decides whether
    ''' rescale items are appended. Each column case wires the same four handlers; only the
    ''' ActiveName value set after its items differs between cases.
    ''' </summary>
    Public Sub ShowGridContextMenu(sender As Object, controltype As String, e As GridCellMouseEventArgs, numoftotalofcolonne As Integer, numofcolonne As Integer, messageString As String, dataTable As DataTable, position As Point)
        ' Apre il contextmenu con le opzioni per le checkbox della tabella CHANNELS_VALUES (colonne Exportable , Open , ASAP3UsesELFAddress)
        ' e della tabella CalibrationValues ( colonna Exportable, colonne nascoste )
        Dim menu As ContextMenuStrip
        Dim s As ToolStripItem

        Select Case e.Button
            Case Windows.Forms.MouseButtons.Right
                If Not e.GridCell Is Nothing Then
                    If Not e.GridPanel.ActiveCell Is Nothing Then
                        Try
                            ' The active cell moves only when the clicked cell is in a different
                            ' row or column, so the right-clicked cell becomes the target. A
                            ' failure here is logged and menu building still goes on.
                            If Not e.GridPanel.ActiveCell.RowIndex = e.GridCell.RowIndex Or Not e.GridPanel.ActiveCell.ColumnIndex = e.GridCell.ColumnIndex Then
                                e.GridPanel.SetActiveCell(e.GridCell)
                            Else
                            End If
                        Catch ex As Exception
                            SuperDebugPrintError(ex.Message)
                        End Try
                    End If
                End If
                ' numofcolonne = columnid , fatta come su tabella CalibrationValues
                If numoftotalofcolonne > 0 Then
                    menu = New ContextMenuStrip
                    menu.Items.Clear()
                    ' A negative column index skips all checkbox items, but the rescale items
                    ' below can still be added.
                    If numofcolonne >= 0 Then
                        Select Case messageString
                            Case "Exportable"
                                menu.Items.Add(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "COMMAND_CheckAllForExportation", Nothing))
                                ' Items(Count - 1) is the item just added, so each Add must be
                                ' followed directly by its own AddHandler.
                                AddHandler menu.Items(menu.Items.Count - 1).Click, AddressOf HandleGridDisabled
                                menu.Items.Add(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "COMMAND_UnCheckAllForExportation", Nothing))
                                AddHandler menu.Items(menu.Items.Count - 1).Click, AddressOf OnUncheckAllClick
                                s = New ToolStripSeparator
                                menu.Items.Add(s)
                                menu.Items.Add(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "COMMAND_CheckAllSelectedForExportation", Nothing))
                                AddHandler menu.Items(menu.Items.Count - 1).Click, AddressOf HandleGridEnabled
                                menu.Items.Add(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "COMMAND_UnCheckAllSelectedForExportation", Nothing))
                                AddHandler menu.Items(menu.Items.Count - 1).Click, AddressOf OnUncheckSelectedClick

                                s = New ToolStripSeparator
                                menu.Items.Add(s)

                                ' Only the Channels and CalibrationValues tables get the text-item
                                ' unchecking entry. dataTable is read only in the Exportable case.
                                Select Case dataTable.TableName
                                    Case "Channels", "CalibrationValues"
                                        menu.Items.Add(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "COMMAND_UnCheckTextItemsForExportation", Nothing))
                                        AddHandler menu.Items(menu.Items.Count - 1).Click, AddressOf UnCheckTextItemsForExportationToolStripMenuItem_Click

                                End Select
                                ' ActiveGrid and ActiveName are set only when a checkbox menu was
                                ' built for a known column name. Otherwise they keep their earlier
                                ' values.
                                ActiveGrid = sender
                                ActiveName = "Exportable"
                            Case "Open"
                                menu.Items.Add(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "COMMAND_CheckAllAsOpen", Nothing))
                                AddHandler menu.Items(menu.Items.Count - 1).Click, AddressOf HandleGridDisabled
                                menu.Items.Add(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "COMMAND_UnCheckAllAsOpen", Nothing))
                                AddHandler menu.Items(menu.Items.Count - 1).Click, AddressOf OnUncheckAllClick

                                s = New ToolStripSeparator
                                menu.Items.Add(s)

                                menu.Items.Add(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "COMMAND_CheckAllSelectedAsOpen", Nothing))
                                AddHandler menu.Items(menu.Items.Count - 1).Click, AddressOf HandleGridEnabled
                                menu.Items.Add(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "COMMAND_UnCheckAllSelectedAsOpen", Nothing))
                                AddHandler menu.Items(menu.Items.Count - 1).Click, AddressOf OnUncheckSelectedClick

                                ActiveGrid = sender
                                ActiveName = "Open"
                            Case "ASAP3UsesELFAddress"
                                menu.Items.Add(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "COMMAND_CheckAllAsASAP3UsesELFAddress", Nothing))
                                AddHandler menu.Items(menu.Items.Count - 1).Click, AddressOf HandleGridDisabled
                                menu.Items.Add(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "COMMAND_UnCheckAllAsASAP3UsesELFAddress", Nothing))
                                AddHandler menu.Items(menu.Items.Count - 1).Click, AddressOf OnUncheckAllClick

                                s = New ToolStripSeparator
                                menu.Items.Add(s)

                                menu.Items.Add(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "COMMAND_CheckAllSelectedAsASAP3UsesELFAddress", Nothing))
                                AddHandler menu.Items(menu.Items.Count - 1).Click, AddressOf HandleGridEnabled
                                menu.Items.Add(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "COMMAND_UnCheckAllSelectedAsASAP3UsesELFAddress", Nothing))
                                AddHandler menu.Items(menu.Items.Count - 1).Click, AddressOf OnUncheckSelectedClick

                                ActiveGrid = sender
                                ActiveName = "ASAP3UsesELFAddress"
                        End Select


                    End If
                    ' Rescale items depend only on controltype, so they can follow the checkbox
                    ' items or stand alone.
                    If controltype = "CHANNELS_ALL" Or controltype = "VALUES_ALL" Then
                        ' menu per rescale max range channels (tab Channels_values) e value (tab calibration)
                        AddRescaleItemsToControl(sender, menu)
                    End If

                    ' When no item was added, no menu opens. The position is relative to sender,
                    ' so sender must be a Control.
                    If menu.Items.Count > 0 Then
                        menu.Show(CType(sender, Control), position.X, position.Y)
                    End If
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Picks the rescale builder by the runtime type of sender. Any other type gets no rescale
    ''' items.
    ''' </summary>
    Private Sub AddRescaleItemsToControl(sender As Object, menu As ContextMenuStrip)
        If TypeOf sender Is DataGridView Then
            AddRescaleItemsToDataGridView(CType(sender, DataGridView), menu)
        ElseIf TypeOf sender Is SuperGridControl Then
            AddRescaleItemsToSuperGrid(CType(sender, SuperGridControl), menu)
        End If
    End Sub
    Private Sub AddRescaleItemsToDataGridView(sender As DataGridView, menu As ContextMenuStrip)
        Dim item As ToolStripItem
        ' Adds the rescale entry only when some cells are selected. A separator goes first only if
        ' the menu already has items, so the menu never starts with a separator.
        If sender.SelectedCells.Count > 0 Then
            If menu.Items.Count > 0 Then
                item = New ToolStripSeparator
                menu.Items.Add(item)
            End If
            menu.Items.Add(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "BUTTON_RESCALETOTHEMAXIMUMRANGE", Nothing))
            Select Case sender.Name
                Case "CHANNELS_ALL"
                    ' The handler is bound to the control that ControlRegistry returns when the
                    ' menu is built. A grid name other than CHANNELS_ALL or VALUES_ALL still gets
                    ' the item, but with no click handler.
                    AddHandler menu.Items(menu.Items.Count - 1).Click, AddressOf ControlRegistry.GetChannels().RiscalaAlMassimoCanali_Click
                Case "VALUES_ALL"
                    AddHandler menu.Items(menu.Items.Count - 1).Click, AddressOf ControlRegistry.GetValues().RiscalaAlMassimoValoriCalibrazione_Click
            End Select

        End If
    End Sub
    Private Sub AddRescaleItemsToSuperGrid(sender As SuperGridControl, menu As ContextMenuStrip)
        Dim item As ToolStripItem
        ' Works like the DataGridView version, but counts the PrimaryGrid's selected cells and
        ' reads the name through the Control cast.
        If sender.PrimaryGrid.SelectedCellCount > 0 Then
            If menu.Items.Count > 0 Then
                item = New ToolStripSeparator
                menu.Items.Add(item)
            End If
            menu.Items.Add(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "BUTTON_RESCALETOTHEMAXIMUMRANGE", Nothing))
            Select Case CType(sender, Control).Name
                Case "CHANNELS_ALL"
                    AddHandler menu.Items(menu.Items.Count - 1).Click, AddressOf ControlRegistry.GetChannels().RiscalaAlMassimoCanali_Click
                Case "VALUES_ALL"
                    AddHandler menu.Items(menu.Items.Count - 1).Click, AddressOf ControlRegistry.GetValues().RiscalaAlMassimoValoriCalibrazione_Click
            End Select

        End If
    End Sub
    ''' <summary>
    ''' Returns True at the first CalibrationTypes row whose ID differs from the active descriptor
    ''' and whose Category equals the active category. For example, rows A (category 2, active), B
    ''' (2) and C (3) give True because of B. A table with one row returns False without scanning.
    ''' </summary>
    Public Function HasMatchingCalibrationType() As Boolean
        Dim iRetVal As Boolean = False
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Rows.Count > 1 Then

            For Each cal As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Rows
                If CType(cal.Item("ID"), String) <> ActiveDevice.CurrentDevice.NomeDesAttivo Then
                    If CType(cal.Item("Category"), Integer) = ActiveDevice.CurrentDevice.CategoriaDesAttivo Then
                        iRetVal = True
                        Exit For
                    End If
                End If
            Next
        End If
        HasMatchingCalibrationType = iRetVal
    End Function

    ''' <summary>
    ''' Uses the same filter as HasMatchingCalibrationType but collects every matching ID. The array
    ''' starts with zero length and grows by one per match, so the example rows give {"B"}, and no
    ''' match gives an empty array.
    ''' </summary>
    Public Function GetNomiDescrizioneCalibrazioni() As String()
        'Restituisce la lista delle calibrazioni appartenenti allo stesso tipo di calibrazione 
        Dim iRetval2(-1) As String

        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Rows.Count > 1 Then

            For Each cal As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Rows
                If CType(cal.Item("ID"), String) <> ActiveDevice.CurrentDevice.NomeDesAttivo Then
                    If CType(cal.Item("Category"), Integer) = ActiveDevice.CurrentDevice.CategoriaDesAttivo Then

                        ReDim Preserve iRetval2(iRetval2.Length)
                        iRetval2(iRetval2.Length - 1) = CType(cal.Item("ID"), String)
                    End If
                End If
            Next
        End If
        GetNomiDescrizioneCalibrazioni = iRetval2
    End Function
    ''' <summary>
    ''' The selection is captured before anything else. An unsupported sender leaves through Exit
    ''' Sub before any grid state is saved. SaveGridState and RestoreGridState bracket the copy.
    ''' </summary>
    Public Sub ImportTargetDescriptors(tablename As String, sender As Object, bindingnav As BindingNavigator)
        Dim actc As CalibrationContext = New CalibrationContext


        If TypeOf (sender) Is DataGridView Then
            CaptureSelectionSnapshot(CType(sender, DataGridView), actc)
        ElseIf TypeOf (sender) Is SuperGridControl Then
            CollectSelectedRows(CType(sender, SuperGridControl), actc)

        Else
            Exit Sub
        End If

        SaveGridState(sender)
        Call CopyRowsToChosenDescriptor(tablename, bindingnav, actc)
        RestoreGridState(sender)
    End Sub
    ''' <summary>
    ''' Does nothing when the binding source list is empty. Otherwise it shows a single-select list
    ''' of descriptors, and each snapshot row is copied under the chosen descriptor unless an
    ''' equivalent row is already there.
    ''' </summary>
    Public Sub CopyRowsToChosenDescriptor(tablename As String, bindingnav As BindingNavigator, actc As CalibrationContext)
        Dim blist() As String = {""}
        Dim form As IxneLor.FrmListaStringhePlain
        Dim row As DataRow
        If bindingnav.BindingSource.List.Count > 0 Then
            form = New IxneLor.FrmListaStringhePlain
            Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, form, "frmListaStringhePlain", True)

            form.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LISTTITLE_TARGET_DESCRIPTORS", Nothing)
            form.My_CancelVisibility = False
            form.My_MultiSelectFlag = False
            form.My_RecordsCount = 0
            form.My_Record = Nothing
            form.My_List = New DataTable
            form.My_Rowfilter = ""

            form.My_List.Columns.Clear()
            form.My_List.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("Descriptor", 10, Nothing))
            'per ogni nome_desc crea un datarow che poi invierà alla lista nome_desc
            Dim cinfos As String() = GetNomiDescrizioneCalibrazioni()
            ' For an empty array UBound is -1, so the loop is skipped and the dialog opens with an
            ' empty list.
            For index As Integer = 0 To UBound(cinfos)
                'il filtro serve per prendere solo le calibrazioni dello stesso tipo e escludere quella in uso
                row = form.My_List.NewRow
                row.Item("Descriptor") = cinfos(index)
                form.My_List.Rows.Add(row)
            Next
            form.My_ColumnNameToSort = ""
            form.My_ColumnNamesToShowInTheVariableList = New String(0, 1) {}
            form.My_ColumnNamesToShowInTheVariableList(0, 0) = "Descriptor"
            form.CaricaValori()
            ' The dialog-active flag is forced on only while the modal list is open, then set back
            ' to its previous value rather than to False.
            Dim oldflag_DialogIsActive As Boolean = SharedVars.extern_DialogIsActive
            SharedVars.extern_DialogIsActive = True
            form.ShowDialog(SharedVars.CurrentForm)
            SharedVars.extern_DialogIsActive = oldflag_DialogIsActive
            form.Dispose()
            ' My_Record was reset to Nothing before the dialog, so it is still Nothing when no
            ' descriptor was picked, and nothing is copied.
            If Not form.My_Record Is Nothing Then

                'IL 2080 non vuole piu nomi duplicati quindi niente piu valori multipli
                Dim oldFlag As Boolean = ExchangeFillingControlsFlag(True)
                Dim addeddesc As Integer = 0
                ' The loop runs from the last position to the first. row2 comes from
                ' actc._lists.Rows at the same position as the loop index.
                actc._lists.Indexes.Sort()
                For index As Integer = actc._lists.Indexes.Count - 1 To 0 Step -1
                    Dim ii As Integer = actc._lists.Indexes(index)
                    Dim row2 As DataRow = actc._lists.Rows(index)
                    Dim filter As String
                    ' The duplicate key depends on the device. ELF-oriented devices match on
                    ' FactoryName; the others match on OffsetByte, plus OffsetBit when the table
                    ' has that column. Single quotes are doubled for the filter syntax, so O'Neil
                    ' becomes 'O''Neil'. Offsets are inserted unquoted as numbers.
                    If ActiveDevice.CurrentDevice.ElfOriented Then
                        filter = "CalibrationTypeID = '" & CStr(form.My_Record(0).Item("Descriptor")).Replace("'", "''") & "' AND " &
                            "FactoryName ='" & CStr(row2.Item("FactoryName")).Replace("'", "''") & "'"
                    Else
                        If row2.Table.Columns.Contains("OffsetBit") Then
                            filter = "CalibrationTypeID = '" & CStr(form.My_Record(0).Item("Descriptor")).Replace("'", "''") & "' AND " &
                                     "OffsetByte = " & CStr(row2.Item("OffsetByte")) & " AND " &
                                     "OffsetBit = " & CStr(row2.Item("OffsetBit"))
                        Else
                            filter = "CalibrationTypeID = '" & CStr(form.My_Record(0).Item("Descriptor")).Replace("'", "''") & "' AND " &
                                     "OffsetByte = " & CStr(row2.Item("OffsetByte"))
                        End If
                    End If
                    'verifica che non sia gia presente la descrizione
                    If ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tablename).Select(filter).Length = 0 Then
                        Dim newrow As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tablename).NewRow
                        For Each col As DataColumn In ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tablename).Columns
                            ' Every column is copied from the source row. The target table's
                            ' DataColumn objects index row2, so row2 must belong to that same
                            ' table. CalibrationTypeID is overwritten afterward.
                            newrow.Item(col) = row2.Item(col)
                        Next
                        newrow.Item("CalibrationTypeID") = CStr(form.My_Record(0).Item("Descriptor"))
                        ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tablename).Rows.Add(newrow)
                        addeddesc += 1
                    End If
                Next
                DoNothing()
                ExchangeFillingControlsFlag(oldFlag)
                ' The device is marked changed and refreshed even when addeddesc is zero.
                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                UpdateChangeFlagAndRefresh()
                ' vdown is True when the active descriptor still has rows in tablename. The values
                ' controls are enabled only in that case.
                Dim vdown As Boolean = (ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tablename).Select("CalibrationTypeID='" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'").Length > 0)
                SetValuesControlsEnabled(vdown)
                If ActiveDevice.CurrentDevice.ElfOriented Then ElfValidationWorkflow.ValidateActiveElf(False, "", False)
                ' Message 85 takes the number of rows added and the chosen descriptor name as
                ' parameters.
                Dim Param() As String = {CStr(addeddesc), CStr(form.My_Record(0).Item("Descriptor"))}
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 85, Param)
            End If

        End If
    End Sub

#Region "CanIdListEditingContext Beeta"

    ''' <summary>
    ''' Maps the kind to its column name and reads that column from row 0 of the CAN_Id table. The
    ''' table needs at least one row, and any other rows are ignored. The result is trimmed.
    ''' </summary>
    Public Function GetCanIdValue(Ds As DataSet, Tipo As CanIdKind) As String
        Dim s As String = ""
        Select Case Tipo
            Case CanIdKind.ToEcu_App_CAN_Id
                s = "ToEcu_App_CAN_Id"
            Case CanIdKind.ToEcu_Kernel_CAN_Id
                s = "ToEcu_Kernel_CAN_Id"
            Case CanIdKind.App_CAN_Id
                s = "App_CAN_Id"
            Case CanIdKind.Kernel_CAN_Id
                s = "Kernel_CAN_Id"
        End Select
        Return CType(Ds.Tables("CAN_Id").Rows(0).Item(s), String).Trim

    End Function
    ''' <summary>
    ''' Uses the same kind-to-column mapping as GetCanIdValue and stores the trimmed value in row 0
    ''' of CAN_Id.
    ''' </summary>
    Public Sub SetCanIdValue(Ds As DataSet, Tipo As CanIdKind, value As String)
        Dim s As String = ""
        Select Case Tipo
            Case CanIdKind.ToEcu_App_CAN_Id
                s = "ToEcu_App_CAN_Id"
            Case CanIdKind.ToEcu_Kernel_CAN_Id
                s = "ToEcu_Kernel_CAN_Id"
            Case CanIdKind.App_CAN_Id
                s = "App_CAN_Id"
            Case CanIdKind.Kernel_CAN_Id
                s = "Kernel_CAN_Id"
        End Select
        Ds.Tables("CAN_Id").Rows(0).Item(s) = value.Trim()
    End Sub

#End Region

    ''' <summary>
    ''' Indexes 1 to 3 map to the breakpoint band names. Every other value, including 0 and
    ''' negatives, returns "ValueBand".
    ''' </summary>
    Public Function BandNameForIndex(index As Integer) As String
        Select Case index
            Case 1
                Return "Bp1Band"
            Case 2
                Return "Bp2Band"
            Case 3
                Return "Bp3Band"
            Case Else
                Return "ValueBand"
        End Select
    End Function

    ''' <summary>
    ''' Accepts only 1, 2, 4 and 8. Combined or other values such as 3 or 0 return False.
    ''' </summary>
    Public Function IsKnownBandCode(bandCode As Integer) As Boolean
        Select Case bandCode
            Case 1, 2, 4, 8
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Does nothing in slave mode. Otherwise the descriptor window stays disabled for the whole
    ''' blocking call that shows the text and waits for the viewer to exit.
    ''' </summary>
    Public Sub ShowTextFileWithUiLocked(textContent As String)
        If Not SharedVars.SlaveMode Then
            EditorStartup.CurrentDescriptor.Enabled = False
            GallaNor.EvneZa.ShowTemporaryTextContentInDefaultApplicationOrECTRTFEditorAndWaitForExit(textContent)
            EditorStartup.CurrentDescriptor.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds GroupID from the grid's ID cells in grid order, leaving out excludedId and
    ''' appending addedId, then joins them with ";" in upper case. For example, IDs a, b, c with b
    ''' excluded and d added give "A;C;D". The row is written only when GroupID is DBNull or differs
    ''' ignoring case. The change flag is refreshed and the group columns rebound either way.
    ''' </summary>
    Public Sub UpdateGroupIdFromGrid(bindingnav As BindingNavigator, grid As DataGridView, Optional addedId As String = "", Optional excludedId As String = "")
        Dim row As DataRow
        ' The array is sized for every grid row, then trimmed to the kept count. An empty grid
        ' yields an empty array.
        Dim ids(grid.Rows.Count - 1) As String
        Dim lastIndex As Integer = -1
        Dim groupId As String
        For index As Integer = 0 To grid.Rows.Count - 1
            If CStr(grid.Rows(index).Cells("ID").Value) <> excludedId Then
                lastIndex += 1
                ids(lastIndex) = CStr(grid.Rows(index).Cells("ID").Value)
            End If
        Next
        ReDim Preserve ids(lastIndex)
        If addedId <> "" Then
            lastIndex += 1
            ReDim Preserve ids(lastIndex)
            ids(lastIndex) = addedId
        End If
        groupId = Join(ids, ";")
        ' The guard keeps the ToUpper calls below from running on Nothing should Join return it.
        If groupId Is Nothing Then groupId = ""
        ' The row edited is the one at the binding source's current position.
        row = CType(bindingnav.BindingSource.List(bindingnav.BindingSource.Position), DataRowView).Row
        If IsDBNull(row("GroupID")) Then
            row.BeginEdit()
            row("GroupID") = groupId.ToUpper()
            row.EndEdit()
        ElseIf StringaNonNull(row, "GroupID").ToUpper() <> groupId.ToUpper() Then
            row.BeginEdit()
            row("GroupID") = groupId.ToUpper()
            row.EndEdit()
        End If
        UpdateChangeFlagAndRefresh()
        BindGroupColumns(bindingnav, grid)
    End Sub
End Module
End Namespace
