' Drives the memory-map grid of the device editor and keeps it in step with the "MemoryMap" table
' of the current device's data set and with _memoryAreaManager, whose current index is the row's
' Counter minus one. Adding an area, picking a type or transmission mode from a list dialog, and
' grid selection all end by moving the current area and re-reading its values into the editor.
' After each data binding, the grid's columns are rebuilt, headed, ordered and filled with
' localized text, and then the saved selection and scroll position are restored. Most entry points
' do nothing unless the device database file is open and checked and the calibration importer is
' not validated.
Imports System.ComponentModel
Imports LandaVik.LorneNex
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports ECTDbClassLibrary.ZenbeDor
Imports GallaNor.CommonModuleAC
Imports IxneLor.FormAndControlModule
Imports LandaVik.StringModule
Imports TelvaVik

Namespace IxdeLio

    Partial Public Class Memory_Control
        Inherits System.Windows.Forms.UserControl

#Region "********************** MemoryMapDataGrid"

        Private Sub HandlePlaceholderEvent(sender As Object, e As EventArgs)
        End Sub

        ''' <summary>
        ''' Runs on a timer and makes sure the grid ends up with a selected row. If there are rows
        ''' but none is selected, it selects the manager's current area, or row 0 when that index is
        ''' negative, and then switches _refreshTimer off. For example, index 3 with only 2 rows
        ''' selects nothing, but the timer still stops.
        ''' </summary>
        Private Sub OnSelectionTimerTick(sender As Object, e As EventArgs)
            If MemoryMapDataGrid.Rows.Count > 0 Then
                If MemoryMapDataGrid.SelectedRows.Count = 0 Then
                    Dim index As Integer = _memoryAreaManager.CurrentMemoryAreaIndex
                    If index > -1 Then
                        If index < MemoryMapDataGrid.Rows.Count Then MemoryMapDataGrid.Rows(index).Selected = True
                    Else
                        MemoryMapDataGrid.Rows(0).Selected = True
                    End If
                    ' The timer is switched off only here, so it keeps ticking while the grid is
                    ' empty or while a row is already selected.
                    _refreshTimer.Enabled = False
                End If
            End If
        End Sub

        ''' <summary>
        ''' Appends a blank memory area, makes it current and rebuilds the editor around it. The
        ''' steps run in order: add the row, rebuild the manager, move the index, check counters,
        ''' rebind the grid, flag the device as changed, then reload the fields and the add/delete
        ''' buttons.
        ''' </summary>
        Private Sub AddMemoryMapRecord(sender As Object, e As EventArgs) Handles AddMemoryArea.Click
            If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
            If DeviceCalibration.CalibrationImporter.IsValidated Then Exit Sub

            Dim newRow As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").NewRow
            ' Counter is 1-based and matches the row position, because selection maps Counter − 1
            ' back to the area index. With 4 rows, the new row gets Counter 5.
            newRow("Counter") = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows.Count + 1
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows.Add(newRow)

            ' The manager is rebuilt over the table after the add, so that its view includes the
            ' new row.
            _memoryAreaManager = New MemoryAreaManagerClass(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap"))
            ' After the add, Count − 1 is the new row's index. With 5 rows that is 4, which lines
            ' up with its Counter of 5.
            SetCurrentMemoryArea(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows.Count - 1)

            Dim counterChanged As Boolean
            ' Counters are re-checked over the whole data set before the grid is rebound, so the
            ' grid shows the checked values.
            ValidazioneCounterMemoryMap(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, counterChanged)

            InitializeMemoryMapControlDataAndMainGrid(True)
            ' Marks the device as modified so the new area is treated as an unsaved change.
            DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
            ResetMemoryAreaState()
            LeggiValoriRecordMemoryMap()
            CheckAddAndDeleteCommandVisibility()
        End Sub

        ''' <summary>
        ''' Lets the user edit the area type or transmission mode by double-clicking a cell. Nothing
        ''' happens when editing is not allowed, or on header clicks, where the row or column index
        ''' is −1. The ID column reuses the ID_Extension double-click handler.
        ''' </summary>
        Private Sub OnMemoryMapCellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles MemoryMapDataGrid.CellDoubleClick
            If Not DeviceEditorControlRegistry.ControlRegistry.IsEditingAllowed Then Exit Sub
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub

            Dim rowIndex As Integer = e.RowIndex
            Dim columnIndex As Integer = e.ColumnIndex

            If MemoryMapDataGrid.Columns(columnIndex).Name = "ID" Then
                OnIdExtensionDoubleClick(ID_Extension, New EventArgs())

            ElseIf MemoryMapDataGrid.Columns(columnIndex).Name = "MemoryAreaType" Then
                ' The type picker is a single-select list dialog built from ModeComboBox items.
                ' Each item's position is stored as CalibrationType, so the chosen position
                ' becomes the new category.
                Dim frm As New IxneLor.FrmListaStringhePlain
                Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, frm, "frmListaStringhePlain", True)
                frm.InizializzaRicerca(VoceDiDatabaseMenu(Generico.SharedVars, "frmListaStringhePlain", "SearchText", Nothing))
                frm.Text = MemoryMapDataGrid.Columns(columnIndex).HeaderText
                frm.My_CancelVisibility = True
                frm.My_MultiSelectFlag = False
                frm.My_RecordsCount = 0
                frm.My_Record = Nothing
                ' A fresh two-column table: a numeric code, plus the display name the user sees.
                frm.My_List = New DataTable
                frm.My_Rowfilter = ""
                frm.My_List.Columns.Add(AggiungiCampo("CalibrationType", 4, Nothing))
                frm.My_List.Columns.Add(AggiungiCampo("SoftwareTypeName", 10, Nothing))

                Dim dialogWasActive As Boolean
                For i As Integer = 0 To ModeComboBox.Items.Count - 1
                    Dim R As DataRow = frm.My_List.NewRow
                    R("SoftwareTypeName") = ModeComboBox.Items(i)
                    ' The code is the combo position i, so this relies on ModeComboBox item order
                    ' matching the SoftwareCategory values.
                    R("CalibrationType") = i
                    frm.My_List.Rows.Add(R)
                Next

                frm.My_ColumnNameToSort = ""
                ' A 1×2 array lists the one visible column: its field name in (0,0) and its
                ' localized header in (0,1).
                frm.My_ColumnNamesToShowInTheVariableList = New String(0, 1) {}
                frm.My_ColumnNamesToShowInTheVariableList(0, 0) = "SoftwareTypeName"
                frm.My_ColumnNamesToShowInTheVariableList(0, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "SoftwareTypeName", Nothing)
                ' Values are loaded only after the list, its columns and the visible-column array
                ' have all been set up.
                frm.CaricaValori()

                ' The previous extern_DialogIsActive value is saved and put back after the modal
                ' dialog, so a dialog opened from inside another one does not clear the outer
                ' flag.
                dialogWasActive = Generico.SharedVars.extern_DialogIsActive
                Generico.SharedVars.extern_DialogIsActive = True
                frm.ShowDialog(Generico.SharedVars.CurrentForm)
                Generico.SharedVars.extern_DialogIsActive = dialogWasActive

                ' My_Record was set to Nothing before showing the dialog, so a non-Nothing value
                ' here means the user made a choice. Cancelling leaves it Nothing and changes
                ' nothing.
                If frm.My_Record IsNot Nothing Then
                    Dim category As LandaVik.LorneNex.SoftwareCategory = CType(frm.My_Record(0)("CalibrationType"), LandaVik.LorneNex.SoftwareCategory)
                    ModeComboBox_SelectedIndexChanged_Code(category)
                End If
                ' Forms shown with ShowDialog are not disposed when they close, so the dialog is
                ' disposed here explicitly.
                frm.Dispose()

            ElseIf MemoryMapDataGrid.Columns(columnIndex).Name = "MemoryAreaTransmissionType" Then
                ' The transmission picker stores ConversionCodes(i) as the code, not the combo
                ' position, because ConversionCodes is indexed in parallel with the
                ' ToDeviceViaComboBox items.
                Dim frm As New IxneLor.FrmListaStringhePlain
                Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, frm, "frmListaStringhePlain", True)
                frm.InizializzaRicerca(VoceDiDatabaseMenu(Generico.SharedVars, "frmListaStringhePlain", "SearchText", Nothing))
                frm.Text = MemoryMapDataGrid.Columns(columnIndex).HeaderText
                frm.My_CancelVisibility = True
                frm.My_MultiSelectFlag = False
                frm.My_RecordsCount = 0
                frm.My_Record = Nothing
                frm.My_List = New DataTable
                frm.My_Rowfilter = ""
                frm.My_List.Columns.Add(AggiungiCampo("ToDeviceVia", 4, Nothing))
                frm.My_List.Columns.Add(AggiungiCampo("ToDeviceViaName", 10, Nothing))

                Dim dialogWasActive As Boolean
                For i As Integer = 0 To ToDeviceViaComboBox.Items.Count - 1
                    Dim R As DataRow
                    Dim addItem As Boolean = True
                    ' The row's ID is upper-cased before comparing, so any letter case of the four
                    ' listed IDs hides code 2. This is the same pairing that
                    ' ValidateTransmissionType rejects.
                    Select Case MemoryMapDataGrid.Rows(rowIndex).Cells("ID").Value.ToString.ToUpper
                        Case "HDR", "CPT", "HDP", "CRP"
                            If DeviceCalibration.CalibrationImporter.ConversionCodes(i) = 2 Then addItem = False
                    End Select
                    If addItem Then
                        R = frm.My_List.NewRow
                        R("ToDeviceViaName") = ToDeviceViaComboBox.Items(i)
                        R("ToDeviceVia") = DeviceCalibration.CalibrationImporter.ConversionCodes(i)
                        frm.My_List.Rows.Add(R)
                    End If
                Next

                frm.My_ColumnNameToSort = ""
                frm.My_ColumnNamesToShowInTheVariableList = New String(0, 1) {}
                frm.My_ColumnNamesToShowInTheVariableList(0, 0) = "ToDeviceViaName"
                frm.My_ColumnNamesToShowInTheVariableList(0, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "ToDeviceViaName", Nothing)
                frm.CaricaValori()

                dialogWasActive = Generico.SharedVars.extern_DialogIsActive
                Generico.SharedVars.extern_DialogIsActive = True
                frm.ShowDialog(Generico.SharedVars.CurrentForm)
                Generico.SharedVars.extern_DialogIsActive = dialogWasActive

                If frm.My_Record IsNot Nothing Then
                    ' The chosen code goes through the same path as a combo commit, so validation,
                    ' the record update and the grid refresh all apply to it.
                    Dim transmission As Integer = CInt(frm.My_Record(0)("ToDeviceVia"))
                    ToDeviceViaComboBox_SelectionChangeCommitted_Code(transmission)
                End If
                frm.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' Keeps the current area in step with the selected row. The row's Counter minus one is the
        ''' area index; for example, Counter 3 gives index 2. Values are re-read only when that
        ''' index actually changes, so re-selecting the current row costs nothing.
        ''' </summary>
        Private Sub OnMemoryMapSelectionChanged(sender As Object, e As EventArgs) Handles MemoryMapDataGrid.SelectionChanged
            If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
            If DeviceCalibration.CalibrationImporter.IsValidated Then Exit Sub

            If MemoryMapDataGrid.SelectedRows.Count > 0 Then
                Dim selectedRow As DataGridViewRow = MemoryMapDataGrid.SelectedRows(0)
                If selectedRow IsNot Nothing Then
                    Dim counter As Integer = CInt(selectedRow.Cells("Counter").Value)
                    If _memoryAreaManager.CurrentMemoryAreaIndex <> counter - 1 Then
                        SetCurrentMemoryArea(counter - 1)
                        LeggiValoriRecordMemoryMap()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the grid's presentation after each binding. It detaches itself and the
        ''' CellValueChanged handler while it edits columns and cells, so its own writes do not
        ''' re-enter it or trigger a validated-column update. Both handlers are attached again once
        ''' the cells are filled.
        ''' </summary>
        Private Sub OnMemoryMapDataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs)
            RemoveHandler MemoryMapDataGrid.DataBindingComplete, AddressOf OnMemoryMapDataBindingComplete
            RemoveHandler MemoryMapDataGrid.CellValueChanged, AddressOf OnMemoryMapCellValueChanged

            Dim displayIndex As Integer

            Dim typeColumn As DataGridViewColumn
            ' The type, transmission and validated columns are unbound display columns. They are
            ' added only when missing, so repeated bindings do not duplicate them.
            If Not MemoryMapDataGrid.Columns.Contains("MemoryAreaType") Then
                typeColumn = New DataGridViewTextBoxColumn With {.Name = "MemoryAreaType"}
                MemoryMapDataGrid.Columns.Add(typeColumn)
            End If

            Dim transmissionColumn As DataGridViewColumn
            If Not MemoryMapDataGrid.Columns.Contains("MemoryAreaTransmissionType") Then
                transmissionColumn = New DataGridViewTextBoxColumn With {.Name = "MemoryAreaTransmissionType"}
                MemoryMapDataGrid.Columns.Add(transmissionColumn)
            End If

            Dim validatedColumn As DataGridViewColumn
            If Not MemoryMapDataGrid.Columns.Contains("Validated") Then
                validatedColumn = New DataGridViewCheckBoxColumn With {.Name = "Validated"}
                MemoryMapDataGrid.Columns.Add(validatedColumn)
            End If

            ' An empty argument array, passed to every localized lookup below.
            Dim Args(-1) As String

            For Each column As DataGridViewColumn In MemoryMapDataGrid.Columns
                Select Case column.Name
                    Case "ID"
                        column.HeaderText = IDLabel.Text
                        column.SortMode = DataGridViewColumnSortMode.NotSortable
                    ' The description column name depends on the selected language. Str gives " 2"
                    ' for language 2, and Trim turns that into "DescL2".
                    Case "DescL" & Trim(Str(Generico.SharedVars.extern_Selected_Language))
                        column.HeaderText = desclabel.Text
                        column.SortMode = DataGridViewColumnSortMode.NotSortable
                    Case "MemoryAreaType"
                        column.HeaderText = ModeLabel.Text
                        column.SortMode = DataGridViewColumnSortMode.NotSortable
                    Case "MemoryAreaTransmissionType"
                        column.HeaderText = VoceDiDatabaseMenu(Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "LABEL_M_TRANSMISSIONMODE", Args)
                        column.SortMode = DataGridViewColumnSortMode.NotSortable
                    Case "Validated"
                        column.HeaderText = VoceDiDatabaseMenu(Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "LABEL_M_VALIDATIONSTATUS_STATUS", Args)
                        column.SortMode = DataGridViewColumnSortMode.NotSortable
                    ' Every other column is hidden, including Counter, CalibrationType and
                    ' ToDeviceVia. Hidden columns stay in the grid, so their cells can still be
                    ' read below.
                    Case Else
                        column.Visible = False
                End Select
            Next

            ' Starting at −1 gives the first column present display index 0. Missing columns are
            ' skipped without leaving a gap, so the order is ID, type, transmission, description,
            ' validated.
            displayIndex = -1
            If MemoryMapDataGrid.Columns.Contains("ID") Then
                displayIndex += 1
                MemoryMapDataGrid.Columns("ID").DisplayIndex = displayIndex
            End If
            If MemoryMapDataGrid.Columns.Contains("MemoryAreaType") Then
                displayIndex += 1
                MemoryMapDataGrid.Columns("MemoryAreaType").DisplayIndex = displayIndex
            End If
            If MemoryMapDataGrid.Columns.Contains("MemoryAreaTransmissionType") Then
                displayIndex += 1
                MemoryMapDataGrid.Columns("MemoryAreaTransmissionType").DisplayIndex = displayIndex
            End If
            If MemoryMapDataGrid.Columns.Contains("DescL" & Trim(Str(Generico.SharedVars.extern_Selected_Language))) Then
                displayIndex += 1
                MemoryMapDataGrid.Columns("DescL" & Trim(Str(Generico.SharedVars.extern_Selected_Language))).DisplayIndex = displayIndex
            End If
            If MemoryMapDataGrid.Columns.Contains("Validated") Then
                displayIndex += 1
                MemoryMapDataGrid.Columns("Validated").DisplayIndex = displayIndex
            End If

            ' Converts each row's numeric codes into localized text. CalibrationType is formatted
            ' with "#0" after "MEMAREATYPE", and ToDeviceVia is trimmed after "LISTTODEVICEVIA",
            ' giving "LISTTODEVICEVIA5" for code 5.
            For Each row As DataGridViewRow In MemoryMapDataGrid.Rows
                Dim calibrationType As Integer = Convert.ToInt32(row.Cells("CalibrationType").Value)
                Dim toDeviceVia As Integer = Convert.ToInt32(row.Cells("ToDeviceVia").Value)

                Dim typeText As String = VoceDiDatabaseMenu(Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "MEMAREATYPE" & VB6_Formatxx(calibrationType, "#0"), Args)
                ' A cell is written only when its text differs, so rebinding with unchanged data
                ' leaves the cells untouched.
                If StringaNonNull(row.Cells("MemoryAreaType").Value) <> typeText Then row.Cells("MemoryAreaType").Value = typeText

                Dim transmissionText As String = VoceDiDatabaseMenu(Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "LISTTODEVICEVIA" & CStr(toDeviceVia).Trim, Args)
                If StringaNonNull(row.Cells("MemoryAreaTransmissionType").Value) <> transmissionText Then row.Cells("MemoryAreaTransmissionType").Value = transmissionText
            Next

            ' Validation marks are refreshed while CellValueChanged is still detached, so this
            ' update does not trigger itself.
            UpdateValidatedColumn()
            ' Mono sizes AllCells columns as they are added (before the binding adds the rows) or
            ' as the grid lays out, not as rows, cell texts or headings come: they are sized here.
            MemoryMapDataGrid.AutoResizeColumns()

            AddHandler MemoryMapDataGrid.CellValueChanged, AddressOf OnMemoryMapCellValueChanged
            AddHandler MemoryMapDataGrid.DataBindingComplete, AddressOf OnMemoryMapDataBindingComplete

            ' Chooses a row to read. If nothing is selected, or the selection differs from
            ' _currentRowIndex, row 0 is selected and read. RestoreGridPosition then replaces this
            ' selection with the saved one.
            If MemoryMapDataGrid.Rows.Count > 0 Then
                If MemoryMapDataGrid.SelectedRows.Count = 0 Then
                    MemoryMapDataGrid.Rows(0).Selected = True
                    LeggiValoriRecordMemoryMap()
                Else
                    If _currentRowIndex <> MemoryMapDataGrid.SelectedRows(0).Index Then
                        MemoryMapDataGrid.Rows(0).Selected = True
                        LeggiValoriRecordMemoryMap()
                    End If
                End If
            End If

            RestoreGridPosition()
            ' The timer then makes sure a row is still selected once the grid has settled.
            StartRefreshTimer()
        End Sub

        ''' <summary>
        ''' Puts back the saved selection and scroll position. Integer.MaxValue, a negative value or
        ''' an index past the end all fall back to the last row; for example, with 3 rows a
        ''' preferred index of 5 selects row 2. Each part swallows its own exceptions, so the grid
        ''' is always made visible at the end.
        ''' </summary>
        Private Sub RestoreGridPosition()
            ' Clearing the selection first makes the preferred row the only selected one.
            MemoryMapDataGrid.ClearSelection()

            Try
                If _preferredSelectionIndex = Integer.MaxValue Then
                    If MemoryMapDataGrid.Rows.Count > 0 Then MemoryMapDataGrid.Rows(MemoryMapDataGrid.Rows.Count - 1).Selected = True
                Else
                    If _preferredSelectionIndex >= 0 And MemoryMapDataGrid.Rows.Count > _preferredSelectionIndex Then
                        MemoryMapDataGrid.Rows(_preferredSelectionIndex).Selected = True
                    Else
                        If MemoryMapDataGrid.Rows.Count > 0 Then MemoryMapDataGrid.Rows(MemoryMapDataGrid.Rows.Count - 1).Selected = True
                    End If
                End If
            Catch ex As Exception
            End Try

            ' Scrolling uses the same rule as selection but reads its own index,
            ' _preferredScrollIndex, so the top visible row can differ from the selected one.
            Try
                If _preferredScrollIndex = Integer.MaxValue Then
                    If MemoryMapDataGrid.Rows.Count > 0 Then MemoryMapDataGrid.FirstDisplayedScrollingRowIndex = MemoryMapDataGrid.Rows.Count - 1
                Else
                    If _preferredScrollIndex >= 0 And MemoryMapDataGrid.Rows.Count > _preferredScrollIndex Then
                        MemoryMapDataGrid.FirstDisplayedScrollingRowIndex = _preferredScrollIndex
                    Else
                        If MemoryMapDataGrid.Rows.Count > 0 Then MemoryMapDataGrid.FirstDisplayedScrollingRowIndex = MemoryMapDataGrid.Rows.Count - 1
                    End If
                End If
            Catch ex As Exception
            End Try

            MemoryMapDataGrid.Visible = True
        End Sub

        ''' <summary>
        ''' Any cell edit re-evaluates the validated column, unless the device is closed or already
        ''' validated.
        ''' </summary>
        Private Sub OnMemoryMapCellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
            If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
            If DeviceCalibration.CalibrationImporter.IsValidated Then Exit Sub
            UpdateValidatedColumn()
        End Sub

        ''' <summary>
        ''' On a key press in a memory-map text box, the importer applies it to the current row of
        ''' "MemoryMap", and the area state is then reset whatever the outcome. It returns False
        ''' without acting when the guards fail. The sender must be a TextBox, or DirectCast throws.
        ''' </summary>
        Private Function ProcessTextBoxKeyDown(sender As Object, e As KeyEventArgs) As Boolean
            Dim handled As Boolean = False
            If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Return handled
            If DeviceCalibration.CalibrationImporter.IsValidated Then Return handled

            handled = DeviceCalibration.CalibrationImporter.ApplyTableRowOnEnterKey(DirectCast(sender, TextBox), e, _currentRowIndex, "MemoryMap")
            ResetMemoryAreaState()
            Return handled
        End Function

        ''' <summary>
        ''' Used during text-box validation. The importer copies the current row's "MemoryMap" value
        ''' into the box and returns its result, and the area state is reset afterwards. It returns
        ''' False when the guards fail.
        ''' </summary>
        Private Function ValidateTextBoxInput(sender As Object) As Boolean
            Dim result As Boolean = False
            If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Return result
            If DeviceCalibration.CalibrationImporter.IsValidated Then Return result

            result = DeviceCalibration.CalibrationImporter.ApplyTableRowToTextBox(DirectCast(sender, TextBox), _currentRowIndex, "MemoryMap")
            ResetMemoryAreaState()
            Return result
        End Function

        ''' <summary>
        ''' After a text box is validated, the importer's flag variant writes the box into the
        ''' current "MemoryMap" row, and the area state is then reset. There is no result to return.
        ''' </summary>
        Private Sub HandleTextBoxValidated(sender As Object)
            If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
            If DeviceCalibration.CalibrationImporter.IsValidated Then Exit Sub

            DeviceCalibration.CalibrationImporter.ApplyTableRowToTextBoxWithFlag(DirectCast(sender, TextBox), _currentRowIndex, "MemoryMap")
            ResetMemoryAreaState()
        End Sub

#End Region

#Region "********************* TORCIA"


        ''' <summary>
        ''' Applies a transmission code to the combo box and to the current area record, then
        ''' re-lays out the editor. An ID and code pair that is rejected is replaced by code 5: for
        ''' example, ID "HDR" with code 2 shows a warning and continues with 5. The layout and
        ''' parameters follow the record's CalibrationType, and the grid is rebuilt last.
        ''' </summary>
        Public Sub ToDeviceViaComboBox_SelectionChangeCommitted_Code(TransmissionType As Integer)

            Dim R As DataRow
            Dim CalibrationType As Integer
            Dim i As Integer

            If ValidateTransmissionType(TransmissionType, ID_Extension.Text) = False Then
                ' The loop does not stop at the first match, so if several items carry code 5, the
                ' last one is selected.
                For i = 0 To ToDeviceViaComboBox.Items.Count - 1
                    If DeviceCalibration.CalibrationImporter.ConversionCodes(i) = 5 Then
                        ToDeviceViaComboBox.SelectedIndex = i
                        ' TransmissionType becomes 5 only if some item has that code. Otherwise
                        ' the rejected value is kept and written to the record below.
                        TransmissionType = 5
                    End If
                Next
            Else
                For i = 0 To ToDeviceViaComboBox.Items.Count - 1
                    ' When no item has the requested code, the combo keeps its previous selection,
                    ' but the record still receives the code.
                    If DeviceCalibration.CalibrationImporter.ConversionCodes(i) = TransmissionType Then
                        ToDeviceViaComboBox.SelectedIndex = i
                    End If
                Next
            End If


            R = _memoryAreaManager.GetCurrentMemoryAreaRecord
            ' The record is assigned only when its stored code differs from the new one.
            If CInt(R("ToDeviceVia")) <> TransmissionType Then
                R("ToDeviceVia") = TransmissionType
            End If

            ' The category is read from the record, not from the mode combo, so layout and
            ' parameters always follow the stored area.
            CalibrationType = Convert.ToInt32(R("CalibrationType"))
            ApplySoftwareCategoryLayout(CalibrationType)
            AdjustParametersBasedOnTransmissionType(CalibrationType)
            InitializeMemoryMapControlDataAndMainGrid(False)

        End Sub

        ''' <summary>
        ''' Verifica la congruenza tra Transmission Type e ID
        ''' </summary>
        Private Function ValidateTransmissionType(ByVal TransmissionType As Integer, ID As String) As Boolean

            ' Every pairing is accepted except code 2 with one of the four IDs. The ID is matched
            ' case-sensitively here, unlike the double-click list, which upper-cases it.
            ValidateTransmissionType = True
            If TransmissionType = 2 Then
                Select Case ID

                    Case "HDR", "CPT", "HDP", "CRP"
                        Dim Args(-1) As String
                        Dim s As String
                        s = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "MsgBox", "MSG250", Args)
                        ' The warning does not block, so the caller falls back to code 5
                        ' immediately without waiting for the user.
                        UIAlertUtilities.SuperNonBlockingWarningMessage(Me, s, Color.Yellow, 0)
                        Return False
                End Select
            End If

        End Function

#End Region


    End Class


End Namespace
