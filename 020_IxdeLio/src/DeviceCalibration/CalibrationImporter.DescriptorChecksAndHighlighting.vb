' Reads calibration descriptor data from the active device's data set and uses it to work out
' address ranges, check byte/bit offset overlaps and find shared-axis rows. It also sets which
' descriptor and group editor controls are visible or enabled, and colours grid cells that are
' unvalidated or hold duplicate names. Most routines read the device through
' ActiveDevice.CurrentDevice and its ElfOriented flag. They reach editor forms through
' ControlRegistry accessors and return early when an accessor yields Nothing. UI-updating routines
' catch exceptions and pass only the message to SuperDebugPrintError, so a failure partway leaves
' earlier control changes in place.
Imports System.Windows.Forms
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.SuperGrid.Style
Imports LandaVik
Imports LandaVik.LorneNex
Imports LandaVik.RegistryUtilityModule
Imports GallaNor
Imports IxneLor
Imports IxdeLio.Generico
Imports DeviceContext
Imports DeviceEditorControlRegistry

Namespace DeviceCalibration
Partial Module CalibrationImporter

    ''' <summary>
    ''' Scans every calibration table for rows of one descriptor and returns the lowest start and
    ''' highest end address they cover, both inclusive. If no row qualifies, found is False and both
    ''' bounds are reset to zero.
    ''' </summary>
    Public Sub GetCalibrationAddressRange(ByVal descriptorName As String, ByRef minAddress As Long, ByRef maxAddress As Long, ByRef found As Boolean)
        ' Starting at the extreme opposite values means the first qualifying row always replaces
        ' both bounds.
        minAddress = System.Int64.MaxValue
        maxAddress = System.Int64.MinValue

        Dim idColumn As String = ""
        Dim sizeColumn As String = ""
        found = False

        For Each table As DataTable In ActiveDevice.CurrentDevice.DeviceDataSet.Tables


            Dim skipTable As Boolean = False

            Select Case table.TableName

                ' Only these six tables get a column pair; any other table keeps skipTable True
                ' and is never filtered, so empty column names never reach Select.
                Case "CalibrationCuboids", "CalibrationCurves", "CalibrationSharedAxes", "CalibrationLimits", "CalibrationMaps", "CalibrationValues"
                    idColumn = "CalibrationTypeID"
                    sizeColumn = "NByte"
                Case Else
                    skipTable = True
            End Select

            If skipTable Then Continue For

            Dim row As DataRow

            ' Doubling single quotes keeps a descriptor name containing an apostrophe from ending
            ' the DataTable filter literal early.
            For Each row In table.Select(idColumn & "='" & descriptorName.Replace("'", "''") & "'")
                ' On ELF-oriented devices, rows not yet marked Validated are left out of the
                ' range.
                If ActiveDevice.CurrentDevice.ElfOriented And Not CBool(row("Validated")) Then Continue For
                Dim addressText As String = row("Address")

                Dim startAddress As Long
                Dim endAddress As Long

                startAddress = CLng(ValTollerante_BinEsaDecSeparatori(addressText, False))
                endAddress = startAddress

                ' The end is inclusive, so a row at address 256 with NByte 4 covers 256 to 259.
                endAddress = endAddress + CLng(ValTollerante_BinEsaDecSeparatori(row.Item(sizeColumn), False)) - 1

                If startAddress < minAddress Then minAddress = startAddress
                If endAddress > maxAddress Then maxAddress = endAddress

                found = True

            Next
        Next

        If Not found Then
            minAddress = 0
            maxAddress = 0
        End If
    End Sub
    ''' <summary>
    ''' Runs the memory editor's expert-mode permission check when that editor is registered,
    ''' logging any exception instead of letting it propagate.
    ''' </summary>
    Public Sub CheckExpertModeAccess()
        If ControlRegistry.GetMemory() Is Nothing Then Return
        Try
            ControlRegistry.GetMemory().VerificaAbilitazioniInFunzioneDiExpertMode()
        Catch ex As Exception
            SuperDebugPrintError(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Refreshes visibility, enabled state, background colour and tooltips of the descriptor
    ''' editor's controls from the calibration-type availability flag and the device's ELF state,
    ''' then runs the editor's offset, size and value checks.
    ''' </summary>
    Public Sub UpdateDescriptorButtons()
        If ControlRegistry.GetTypes() Is Nothing Then Return
        Try

            Dim elfValid As Boolean

            ' elfValid keeps its default False when the device is not ELF-oriented, and the next
            ' line does not depend on it in that case.
            If ActiveDevice.CurrentDevice.ElfOriented Then ElfSymbolValidation.ElfValidationWorkflow.ValidateActiveElf(False, "", elfValid)

            ' And binds tighter than Or, so adding is allowed unless the device is ELF-oriented
            ' and the ELF did not validate.
            Dim allowAdd As Boolean = ActiveDevice.CurrentDevice.ElfOriented And elfValid Or Not ActiveDevice.CurrentDevice.ElfOriented

            ControlRegistry.GetTypes().AggiungiNuovoDescrittore.Visible = ControlRegistry.IsCalTypeAvailable And allowAdd
            ControlRegistry.GetTypes().DeleteDescriptor.Visible = ControlRegistry.IsCalTypeAvailable

            If ControlRegistry.IsCalTypeAvailable And ActiveDevice.CurrentDevice.ElfOriented Then
                ControlRegistry.GetTypes().BackGroundColorFor_TYPE_VARIABLE_NAME = Color.White
                ControlRegistry.GetTypes().GetToolTip().SetToolTip(ControlRegistry.GetTypes().TYPE_VARIABLENAME, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP", Nothing))
            Else
                ControlRegistry.GetTypes().BackGroundColorFor_TYPE_VARIABLE_NAME = SystemColors.Control
                ControlRegistry.GetTypes().GetToolTip().SetToolTip(ControlRegistry.GetTypes().TYPE_VARIABLENAME, "")
            End If
            ControlRegistry.GetTypes().ImportDescriptor.Visible = ControlRegistry.IsCalTypeAvailable And allowAdd
            ControlRegistry.GetTypes().ImportDescriptor.ToolTipText = Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "IMPORTDES", Nothing)

            ControlRegistry.GetTypes().EsportaADES.Visible = False
            ControlRegistry.GetTypes().ImportaA2L.Visible = ControlRegistry.IsCalTypeAvailable And ActiveDevice.CurrentDevice.ElfOriented And ActiveDevice.CurrentDevice.ELFESTExists
            ControlRegistry.GetTypes().ImportaA2L.ToolTipText = Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "IMPORTA2LVARIABLES", Nothing)
            ControlRegistry.GetTypes().ExportDescriptorToCSVFile.Visible = ControlRegistry.IsCalTypeAvailable AndAlso IsCsvExportEnabled()

            ControlRegistry.GetTypes().RenameDescriptor.Enabled = ControlRegistry.IsCalTypeAvailable
            ControlRegistry.GetTypes().TYPE_MAXSIZE.Enabled = ControlRegistry.IsCalTypeAvailable
            ControlRegistry.GetTypes().CalibrationSizeCalculator.Enabled = ControlRegistry.IsCalTypeAvailable
            ControlRegistry.GetTypes().TYPE_NOTES.Enabled = ControlRegistry.IsCalTypeAvailable
            ControlRegistry.GetTypes().TextSelectorAddress.Enabled = ControlRegistry.IsCalTypeAvailable
            ControlRegistry.GetTypes().TYPE_RELATEDEXTENSION.Enabled = ControlRegistry.IsCalTypeAvailable

            ' Save access is refreshed after the control states above are set and before the three
            ' selector checks run.
            UpdateSaveChangeAccess()

            ControlRegistry.GetTypes().SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaOffset()
            ControlRegistry.GetTypes().SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaDimensione()
            ControlRegistry.GetTypes().SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaValore()
        Catch ex As Exception
            SuperDebugPrintError(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the registry setting "CSV" equals 1 and the descriptor row currently
    ''' selected in the types navigator has category Constant, Curve or Cuboid.
    ''' </summary>
    Public Function IsCsvExportEnabled() As Boolean
        Dim category As SoftwareCategory

        Dim csvSetting As Double
        Dim isSupported As Boolean

        ' The Category column is optional; without it category keeps its default value and is only
        ' then tested by the Select Case below.
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("Category") Then
            ' Takes the row at the binding source's current Position, so the result follows the
            ' navigator's selection, and the types editor must be registered.
            Dim typeRow As DataRow = CType(ControlRegistry.GetTypes().TypesNavigator.BindingSource.List(ControlRegistry.GetTypes().TypesNavigator.BindingSource.Position), DataRowView).Row
            category = CType(typeRow("Category"), SoftwareCategory)
        End If

        isSupported = False

        Select Case category
            Case SoftwareCategory.Constant, SoftwareCategory.Curve, SoftwareCategory.Cuboid
                isSupported = True

            Case Else
        End Select

        ' The stored string, with "0" as the default, is converted to Double, so the setting has
        ' to read as exactly 1 to enable export.
        csvSetting = GetECTClientSettingRegistryValue(False, "CSV", "0")

        ' The comparison binds tighter than And, so this is (csvSetting = 1) And isSupported.
        IsCsvExportEnabled = csvSetting = 1 And isSupported
    End Function
    ''' <summary>
    ''' Colours a SuperGrid cell on ELF-oriented devices: red for an unvalidated Validated cell,
    ''' orange for a FactoryName or VarNameL* value that appears in more than one row. filterPrefix
    ''' is put verbatim in front of the column comparison in the filter expression.
    ''' </summary>
    Public Sub HighlightGridCell(ByVal grid As SuperGridControl, ByVal cell As GridCell, ByVal filterPrefix As String)
        ' Indexes outside the grid's rows or columns leave the cell untouched.
        If cell.RowIndex >= 0 And grid.PrimaryGrid.Rows.Count > cell.RowIndex And cell.ColumnIndex >= 0 And grid.PrimaryGrid.Columns.Count > cell.ColumnIndex Then
            Dim cellText As String = StringaNonNull(cell.Value)

            Dim column As GridColumn


            If ActiveDevice.CurrentDevice.ElfOriented Then

                column = grid.PrimaryGrid.Columns(cell.ColumnIndex)

                Select Case column.Name
                    Case "Validated"
                        If column.Visible Then
                            ' This branch turns the cell red while the value is False, and
                            ' restores the default colour once the value becomes True.
                            If CBool(cell.Value) = False And cell.CellStyles.Default.Background.Color1 <> Color.Red Then
                                cell.CellStyles.Default.Background.Color1 = Color.Red
                                cell.CellStyles.Default.Background.Color2 = Color.Red
                            ElseIf CBool(cell.Value) = True Then
                                cell.CellStyles.Default.Background.Color1 = Color.Empty
                                cell.CellStyles.Default.Background.Color2 = Color.Empty
                            Else
                            End If
                        End If

                    Case "FactoryName"
                        If column.Visible Then
                            ' Duplicates are counted in the whole DataTable behind the grid's
                            ' BindingSource and DataView, not only in the rows the view shows.
                            Dim sourceTable As DataTable = CType(CType(grid.PrimaryGrid.DataSource, BindingSource).DataSource, DataView).Table
                            ' Case sensitivity is switched on for the shared table itself, so
                            ' "Abc" and "ABC" count as different names here and in any later
                            ' Select on that table.
                            sourceTable.CaseSensitive = True
                            Dim matchCount As Integer = sourceTable.Select(filterPrefix & column.Name & " = '" & cellText.Replace("'", "''") & "'").Length
                            ' The cell's own row always matches, so a count of 2 means one other
                            ' row has the same name, for example two rows both named X.
                            If matchCount > 1 Then
                                cell.CellStyles.Default.Background.Color1 = Color.Orange
                                cell.CellStyles.Default.Background.Color2 = Color.Orange
                            Else
                                cell.CellStyles.Default.Background.Color1 = SystemColors.Control
                                cell.CellStyles.Default.Background.Color2 = SystemColors.Control
                            End If
                        End If
                    Case Else
                        ' Any column whose name begins with VarNameL gets the same duplicate
                        ' check. A unique value restores a Window-to-Control gradient rather than
                        ' the flat Control colour used for FactoryName.
                        If column.Name.StartsWith("VarNameL") Then
                            If column.Visible Then
                                Dim varTable As DataTable = CType(CType(grid.PrimaryGrid.DataSource, BindingSource).DataSource, DataView).Table
                                varTable.CaseSensitive = True
                                Dim varMatchCount As Integer = varTable.Select(filterPrefix & column.Name & " = '" & cellText.Replace("'", "''") & "'").Length
                                If varMatchCount > 1 Then
                                    cell.CellStyles.Default.Background.Color1 = Color.Orange
                                    cell.CellStyles.Default.Background.Color2 = Color.Orange
                                Else
                                    cell.CellStyles.Default.Background.Color1 = SystemColors.Window
                                    cell.CellStyles.Default.Background.Color2 = SystemColors.Control
                                End If
                            End If
                        End If
                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' DataGridView version of the Validated-cell colouring, applied to one row. A negative row
    ''' index, such as a header event, is ignored.
    ''' </summary>
    Public Sub HighlightUnvalidatedCell(ByVal grid As DataGridView, ByVal rowIndex As Integer)
        If rowIndex < 0 Then Return
        If ActiveDevice.CurrentDevice.ElfOriented Then
            If grid.Columns.Contains("Validated") Then
                If grid.Columns("Validated").Visible Then
                    ' The cell turns red while the value is False, and a later True value
                    ' restores the default background.
                    If CBool(grid.Rows(rowIndex).Cells("Validated").Value) = False Then
                        grid.Rows(rowIndex).Cells("Validated").Style.BackColor = Color.Red
                    Else
                        grid.Rows(rowIndex).Cells("Validated").Style.BackColor = Color.Empty
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' True only when the TabDatalogger table exists and holds at least one row.
    ''' </summary>
    Public Function HasDataloggerTable() As Boolean
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("TabDatalogger") Then
            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDatalogger").Rows.Count > 0 Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Deselects each currently selected cell of a DataGridView.
    ''' </summary>
    Public Sub ClearDataGridSelection(ByRef grid As DataGridView)
        Dim cell As DataGridViewCell
        For Each cell In grid.SelectedCells
            cell.Selected = False
        Next
    End Sub
    ''' <summary>
    ''' Deselects each currently selected cell in the primary grid of a SuperGrid.
    ''' </summary>
    Public Sub ClearSuperGridSelection(ByRef grid As SuperGridControl)
        Dim cell As GridCell
        For Each cell In grid.PrimaryGrid.SelectedCells
            cell.IsSelected = False
        Next
    End Sub
    ''' <summary>
    ''' Reports whether the first and last byte position of a calibration row fall inside another
    ''' row's range. Ranges are taken from the active descriptor across all six calibration tables.
    ''' On ELF-oriented devices both flags stay True and nothing is checked.
    ''' </summary>
    Public Sub CheckOffsetOverlap(ByVal row As DataRow, ByRef startFree As Boolean, ByRef endFree As Boolean)

        Dim startOffset, endOffset As Double
        Dim otherRow As DataRow
        Dim checkSame As Boolean
        Dim otherStart As Double
        Dim otherEnd As Double

        startFree = True
        endFree = True

        If ActiveDevice.CurrentDevice.ElfOriented Then Return

        ' Positions are counted in bytes with bits as eighths. OffsetByte 4 with OffsetBit 2 gives
        ' a start of 4.25.
        startOffset = row("OffsetByte")

        If row.Table.Columns.Contains("OffsetBit") Then startOffset += CDbl(row("OffsetBit")) / 8

        ' With NByte 1 the end is also 4.25; an NBit of 3 then adds 2/8, giving an end of 4.5.
        endOffset = startOffset + (CDbl(row("NByte")) - 1)

        If row.Table.Columns.Contains("NBit") Then
            If CInt(row("NBit")) <> 0 Then
                endOffset += (CDbl(row("NBit")) - 1) / 8
            End If
        End If

        ' The first row in the same table with exactly the same range is treated as the row being
        ' checked and skipped once. A second identical range later on still counts as an overlap.
        checkSame = True
        For Each table As DataTable In ActiveDevice.CurrentDevice.DeviceDataSet.Tables
            Dim sameTable As Boolean

            Select Case table.TableName
                Case "CalibrationValues", "CalibrationLimits", "CalibrationCurves", "CalibrationSharedAxes", "CalibrationMaps", "CalibrationCuboids"
                    sameTable = table.TableName = row.Table.TableName

                    ' Other rows are filtered by the active descriptor name (NomeDesAttivo), not
                    ' by the checked row's own CalibrationTypeID.
                    For Each otherRow In table.Select("CalibrationTypeID = '" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'")

                        otherStart = otherRow("OffsetByte")
                        If otherRow.Table.Columns.Contains("OffsetBit") Then otherStart += CDbl(otherRow("OffsetBit")) / 8

                        otherEnd = otherStart + (CDbl(otherRow("NByte")) - 1)

                        If otherRow.Table.Columns.Contains("NBit") Then
                            If CInt(otherRow("NBit")) <> 0 Then
                                otherEnd += (CDbl(otherRow("NBit")) - 1) / 8
                            End If
                        End If

                        Dim compare As Boolean

                        compare = True

                        'Verifica se sta controllando lo stesso elemento
                        If sameTable And checkSame Then
                            If otherStart = startOffset And otherEnd = endOffset Then
                                checkSame = False
                                compare = False
                            End If
                        End If

                        If compare Then
                            ' Each flag tests only whether that endpoint lies inside another
                            ' range. Once both are False no later row can change the answer, so
                            ' the sub exits.
                            If startOffset >= otherStart And startOffset <= otherEnd Then
                                startFree = False
                                If Not endFree Then Exit Sub
                            End If
                            If endOffset >= otherStart And endOffset <= otherEnd Then
                                endFree = False
                                If Not startFree Then Exit Sub
                            End If
                        End If
                    Next

                Case Else

            End Select
        Next
    End Sub
    ''' <summary>
    ''' Returns the row whose columns hold the requested axis data and sets resultPrefix to the
    ''' column prefix to use on it. A "Var_" prefix, or a row type outside the listed codes, returns
    ''' the input row with the prefix unchanged.
    ''' </summary>
    Public Function FindSharedAxisRow(ByVal row As DataRow, ByVal prefix As String, ByRef resultPrefix As String) As DataRow
        Select Case prefix
            Case "Var_"
                resultPrefix = prefix
                Return row
            Case Else
                Select Case CInt(row("Type"))
                    ' For these type codes the data lives in CalibrationSharedAxes and is matched
                    ' by the row's prefixed FactoryName and its CalibrationTypeID. The lookup runs
                    ' only on ELF-oriented devices that have that table.
                    Case 62 To 65, 67, 68
                        Dim axisRows As DataRow() = New DataRow() {}
                        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationSharedAxes") And ActiveDevice.CurrentDevice.ElfOriented Then
                            axisRows = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationSharedAxes").Select("FactoryName='" & CStr(row(prefix & "FactoryName")).Replace("'", "''") & "' AND CalibrationTypeID='" & CStr(row("CalibrationTypeID")).Replace("'", "''") & "'")
                        End If
                        ' Exactly one match is required. Zero or several matches return Nothing
                        ' and leave resultPrefix as the caller passed it.
                        If axisRows.Length = 1 Then
                            resultPrefix = "BreakPoint1_"
                            Return axisRows(0)
                        Else
                            Return Nothing
                        End If
                    Case Else
                        resultPrefix = prefix
                        Return row

                End Select
        End Select
    End Function
    ''' <summary>
    ''' Shows an empty text box in red and a filled one in white.
    ''' </summary>
    Public Sub MarkTextBoxIfEmpty(ByVal box As TextBox)
        If box.Text = "" Then
            box.BackColor = Color.Red
        Else
            box.BackColor = Color.White
        End If
    End Sub
    ''' <summary>
    ''' Same red-or-white marking for a label.
    ''' </summary>
    Public Sub MarkLabelIfEmpty(ByVal label As Label)
        If label.Text = "" Then
            label.BackColor = Color.Red
        Else
            label.BackColor = Color.White
        End If
    End Sub
    ''' <summary>
    ''' Enables the group delete buttons only when the Groups table has rows. It enables the
    ''' visibility and rename controls only when the groups navigator's binding source has items.
    ''' </summary>
    Public Sub UpdateGroupButtons()
        If ControlRegistry.GetGroups() Is Nothing Then Return
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("Groups") Then
            ' Select() with no filter returns current rows only, so rows marked deleted do not
            ' keep the delete buttons enabled.
            ControlRegistry.GetGroups().Groups_Navigator_Elimina.Enabled = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Select().Length > 0
            ControlRegistry.GetGroups().Groups_Navigator_EliminaInutilizzati.Enabled = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Select().Length > 0
        Else
            ControlRegistry.GetGroups().Groups_Navigator_Elimina.Enabled = False
            ControlRegistry.GetGroups().Groups_Navigator_EliminaInutilizzati.Enabled = False
        End If

        If ControlRegistry.GetGroups().GroupsNavigator.BindingSource Is Nothing Then
            ControlRegistry.GetGroups().GROUP_VISIBLE.Enabled = False
            ControlRegistry.GetGroups().BUTTON_CHANGEGROUPNAME.Enabled = False
        Else
            ControlRegistry.GetGroups().GROUP_VISIBLE.Enabled = ControlRegistry.GetGroups().GroupsNavigator.BindingSource.Count > 0
            ControlRegistry.GetGroups().BUTTON_CHANGEGROUPNAME.Enabled = ControlRegistry.GetGroups().GroupsNavigator.BindingSource.Count > 0
        End If
    End Sub
    ''' <summary>
    ''' Event-handler signature so it can be attached directly to an event; it enables the active
    ''' grid.
    ''' </summary>
    Public Sub HandleGridEnabled(ByVal sender As Object, ByVal e As EventArgs)
        SetActiveGridEnabled(True)
    End Sub
    Public Sub HandleGridDisabled(ByVal sender As Object, ByVal e As EventArgs)
        SetActiveGridEnabled(False)
    End Sub
    ''' <summary>
    ''' Dispatches on the runtime type of ActiveGrid; any other type, or Nothing, does nothing.
    ''' </summary>
    Public Sub SetActiveGridEnabled(ByVal enabled As Boolean)
        If TypeOf ActiveGrid Is DataGridView Then
            CheckDataGridRows(enabled)
        ElseIf TypeOf ActiveGrid Is SuperGridControl Then
            CheckSuperGridRows(enabled)
        End If
    End Sub
End Module
End Namespace
