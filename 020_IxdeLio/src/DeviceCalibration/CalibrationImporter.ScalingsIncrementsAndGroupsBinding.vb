' Prepares the device editor's pages from the current device's DataSet. It fills the type lists
' and the available-groups grids, and binds the scalings, increments and groups pages to their
' tables. Each Bind routine first clears its ControlRegistry bound flag and disables its page. It
' sets the flag and re-enables the page only after it finds and binds the table, so a device
' without that table leaves the page disabled. RefreshGroupGrids later reads these shared flags to
' decide which pages may have their group columns rebound. Each available-groups grid goes through
' FillAvailableGroupsGrid and then SetGroupColumnHeaders, ending with only the selected language's
' name column and ID visible.
Imports DeviceContext
Imports DeviceEditorControlRegistry
Imports DeviceEditorHost
Imports ECTDbClassLibrary
Imports LandaVik
Imports IxneLor
Imports ElfSymbolValidation

Namespace DeviceCalibration
Partial Module CalibrationImporter

    ''' <summary>
    ''' Fills the type selectors first, then the available-groups grids of the limits, values,
    ''' curves, shared axes, maps and cuboids pages; the channels and virtual channels grids are
    ''' filled only by RefreshGroupGrids.
    ''' </summary>
    Public Sub LoadTypeListsAndGroups()
        '
        ' Initialize Lists
        '
        BindComboToTable(ActiveDevice.CurrentDevice.LimitsTypes, ControlRegistry.GetLimits().LIMITS_TYPES_LIST)

        ControlRegistry.GetCurvesMain().FillTypeLlist(ActiveDevice.CurrentDevice.CurvesTypes)
        ControlRegistry.GetSharedAxesMain().FillTypeLlist(ActiveDevice.CurrentDevice.SharedAxesTypes)
        ControlRegistry.GetMapsMain().FillTypeLlist(ActiveDevice.CurrentDevice.MapsTypes)
        ControlRegistry.GetCuboidsMain().FillTypeLlist(ActiveDevice.CurrentDevice.CuboidsTypes)
        ' Processes queued window messages so the lists filled above can handle them before
        ' BindCalibrationTypes runs.
        System.Windows.Forms.Application.DoEvents()
        BindCalibrationTypes()

        '
        ' Initialize AvailableGroups lists
        '
        FillAvailableGroupsGrid(ControlRegistry.GetLimits().Limits_AvailableGroups)
        FillAvailableGroupsGrid(ControlRegistry.GetValues().VALUES_AvailableGroups)
        FillAvailableGroupsGrid(ControlRegistry.GetCurvesMain().AvailableGroups)
        FillAvailableGroupsGrid(ControlRegistry.GetSharedAxesMain().AvailableGroups)
        FillAvailableGroupsGrid(ControlRegistry.GetMapsMain().AvailableGroups)
        FillAvailableGroupsGrid(ControlRegistry.GetCuboidsMain().AvailableGroups)
    End Sub

    Public Sub BindScalings()
        ' These three start cleared, so a device without the CalibrationScalings table leaves the
        ' flag False and both the control and its tab page disabled.
        ControlRegistry.EditorFlagScalingsBound = False
        ControlRegistry.GetScalings().Enabled = False
        EditorStartup.CurrentDescriptor.TabPageScalings.Enabled = False

        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationScalings") = True Then

            Dim CurrentSourceScalingsBindingSource As New System.Windows.Forms.BindingSource
            ' DefaultView is one shared view per table, so clearing its RowFilter shows every row
            ' to the navigator and to anything else bound to that view.
            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings").DefaultView.RowFilter = ""

            CurrentSourceScalingsBindingSource.DataSource = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings").DefaultView

            ControlRegistry.GetScalings().ScalingsNavigator.BindingSource = CurrentSourceScalingsBindingSource
            ControlRegistry.GetScalings().ScalingsNavigator.Refresh()
            ' The flag becomes True once the navigator has its new source, before the text
            ' bindings are made.
            ControlRegistry.EditorFlagScalingsBound = True

            ' Clearing before Add is required because WinForms throws when a second binding
            ' targets the same "Text" property of a control.
            ControlRegistry.GetScalings().SCALING_TYPE.DataBindings.Clear()
            ControlRegistry.GetScalings().SCALING_TYPE.DataBindings.Add("Text", CurrentSourceScalingsBindingSource, "Type")

            ControlRegistry.GetScalings().SCALING_ID.DataBindings.Clear()
            ControlRegistry.GetScalings().SCALING_ID.DataBindings.Add("Text", CurrentSourceScalingsBindingSource, "ID")
            ControlRegistry.GetScalings().AssegnaTestiScaling()

            ' Runs after both text bindings exist, so the ID and Type controls already follow the
            ' navigator's current row.
            ControlRegistry.GetScalings().VerificaLimiti()

            EditorStartup.CurrentDescriptor.TabPageScalings.Enabled = True
            ControlRegistry.GetScalings().Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' Follows the same pattern as BindScalings for the Increments table, but calls
    ''' AggiornaListaIncrementCollegati before setting texts and has no VerificaLimiti step.
    ''' </summary>
    Public Sub BindIncrements()
        ControlRegistry.EditorFlagIncrementsBound = False
        ControlRegistry.GetIncrements().Enabled = False
        EditorStartup.CurrentDescriptor.TabPageIncrements.Enabled = False

        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("Increments") = True Then

            Dim IncrementsBindingSource As New System.Windows.Forms.BindingSource
            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Increments").DefaultView.RowFilter = ""

            IncrementsBindingSource.DataSource = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Increments").DefaultView

            ControlRegistry.GetIncrements().IncrementsNavigator.BindingSource = IncrementsBindingSource
            ControlRegistry.GetIncrements().IncrementsNavigator.Refresh()
            ControlRegistry.EditorFlagIncrementsBound = True

            ControlRegistry.GetIncrements().INCREMENT_TYPE.DataBindings.Clear()
            ControlRegistry.GetIncrements().INCREMENT_TYPE.DataBindings.Add("Text", IncrementsBindingSource, "Type")

            ControlRegistry.GetIncrements().INCREMENT_ID.DataBindings.Clear()
            ControlRegistry.GetIncrements().INCREMENT_ID.DataBindings.Add("Text", IncrementsBindingSource, "ID")
            ControlRegistry.GetIncrements().AggiornaListaIncrementCollegati()

            ControlRegistry.GetIncrements().AssegnaTestiIncrement()

            EditorStartup.CurrentDescriptor.TabPageIncrements.Enabled = True
            ControlRegistry.GetIncrements().Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Unlike the scalings and increments pages, this one leaves the Groups control itself enabled
    ''' and does not reset the table's RowFilter. UpdateGroupButtons runs here while the flag is
    ''' False, and runs again at the end when the file is open and checked.
    ''' </summary>
    Public Sub BindGroups()
        ControlRegistry.EditorFlagGroupsBound = False
        EditorStartup.CurrentDescriptor.TabPageGroups.Enabled = False
        UpdateGroupButtons()

        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("Groups") = True Then

            Dim GroupsBindingSource As New System.Windows.Forms.BindingSource
            GroupsBindingSource.DataSource = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").DefaultView

            ControlRegistry.GetGroups().GroupsNavigator.BindingSource = GroupsBindingSource
            ControlRegistry.GetGroups().GroupsNavigator.Refresh()
            ControlRegistry.EditorFlagGroupsBound = True

            ControlRegistry.GetGroups().GROUP_ID.DataBindings.Clear()
            ControlRegistry.GetGroups().GROUP_ID.DataBindings.Add("Text", GroupsBindingSource, "ID")

            ControlRegistry.GetGroups().GROUP_VISIBLE.DataBindings.Clear()
            ControlRegistry.GetGroups().GROUP_VISIBLE.DataBindings.Add("Checked", GroupsBindingSource, "Visible")

            ' With AutoGenerateColumns False, setting DataSource adds no column per table field,
            ' so the grid shows only the ID, language and Notes columns built here.
            With ControlRegistry.GetGroups().GROUP_DATAGRID
                .AutoGenerateColumns = False
                '
                ' ClearColumns
                '
                .Columns.Clear()

                '
                ' ID
                '
                .Columns.Add("ID", VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "COLUMN_GROUP_ID", Nothing))
                ' Columns.Count - 1 addresses the column that Columns.Add has just appended; the
                ' same idiom is used for the Notes column.
                .Columns(.Columns.Count - 1).DataPropertyName = "ID"
                .Columns(.Columns.Count - 1).ReadOnly = True
                ' The system Control colour gives the read-only ID column the look of a disabled
                ' field.
                .Columns(.Columns.Count - 1).DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control

                .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells

            End With

            '
            ' Add language specific Columns
            '
            AddLanguageColumns(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups"), "VarNameL", ControlRegistry.GetGroups().GROUP_DATAGRID)
            '
            ' NOTES
            '
            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Columns.Contains("Notes") = True Then
                With ControlRegistry.GetGroups().GROUP_DATAGRID
                    ' The Notes column is added only when the Groups table has a Notes field, and
                    ' unlike ID it stays editable.
                    .Columns.Add("ID", VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_NOTES", Nothing))
                    .Columns(.Columns.Count - 1).DataPropertyName = "Notes"
                    .Columns(.Columns.Count - 1).ReadOnly = False
                End With
            End If
            ' Bound once its columns are there: Mono fills no column whose DataPropertyName is set after the bind.
            ControlRegistry.GetGroups().GROUP_DATAGRID.DataSource = GroupsBindingSource
            FixVerticalScrollBar(ControlRegistry.GetGroups().GROUP_DATAGRID)

            ControlRegistry.GetGroups().SistemaAspettoTabellaGruppi()

            '
            ' Nota: questa sub va chiamata solo se il file aperto contiene tabella Groups
            '
            If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = True Then

                ' The linked-object lists are rebuilt only when
                ' TheDeviceDatabaseFileIsOpenAndChecked is True; otherwise the grid is bound but
                ' these lists and the buttons keep their previous state.
                ControlRegistry.GetGroups().Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
                ControlRegistry.GetGroups().Aggiorna_ListaOggettiCollegatiANessunGruppo()
                UpdateGroupButtons()
            End If

            ControlRegistry.GetGroups().NotesControl.Tag = "Notes"
            ' The tab page is re-enabled even when the file is not yet open and checked.
            EditorStartup.CurrentDescriptor.TabPageGroups.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs the calibration loaders in a fixed order: limits (with True), formulas, values, shared
    ''' axes, curves, maps, a view refresh and then virtual channels.
    ''' </summary>
    Public Sub InitializeDeviceEditor()
        Dim savedValue As Boolean = HasValidCurrentTypeRow()
        BindCalibrationLimits(True)
        BindCalibrationFormulas()
        ShowCalibrationValues()
        LoadSharedAxes()
        LoadCurves()
        LoadMaps()
        RefreshCalibrationView()
        LoadVirtualChannels()
    End Sub

    ''' <summary>
    ''' Returns without touching the grid when the Groups table is missing or has zero rows, so the
    ''' grid keeps whatever it showed before.
    ''' </summary>
    Public Sub FillAvailableGroupsGrid(ByVal WhichDataGridView As System.Windows.Forms.DataGridView)

        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("Groups") = False Then Exit Sub
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Rows.Count = 0 Then Exit Sub

        Dim tmpAvailableGroupsBindingSource As New System.Windows.Forms.BindingSource
        ' Builds the sort from the selected language index. For example, with
        ' extern_Selected_Language = 2, Str gives " 2" (a leading space for the sign), Trim
        ' removes it, and the sort becomes "VarNameL2 ASC".
        CollegaCOPIADITabellaAGriglia_Semplificato_RowFilter(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups"), WhichDataGridView, "", "VarNameL" & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language)) & " ASC")

        ' Headers and visibility are set after the grid has been filled, because the fill creates
        ' the columns this step looks up by name.
        SetGroupColumnHeaders(WhichDataGridView)

        CorreggiRappresentazioneVerticalScrollBarDataGridView(WhichDataGridView)
    End Sub

    ''' <summary>
    ''' Shows only the name column for the selected language plus ID. For language 2, VarNameL2 gets
    ''' the translated label and display position 1, while VarNameL1, VarNameL3 and any other
    ''' columns are hidden.
    ''' </summary>
    Public Sub SetGroupColumnHeaders(ByVal WhichDataGridView As System.Windows.Forms.DataGridView)

        WhichDataGridView.ColumnHeadersVisible = True

        Dim DisplayIndex As Integer = 0

        Dim currcolumn As System.Windows.Forms.DataGridViewColumn
        Dim ColumnNameStartWith As String = "VarNameL"
        Dim ColumnLabel As String = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_DISPLAYID", Nothing)

        If WhichDataGridView.Columns.Contains(ColumnNameStartWith & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language))) = True Then
            currcolumn = WhichDataGridView.Columns(ColumnNameStartWith & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language)))
            currcolumn.HeaderText = ColumnLabel
            currcolumn.Visible = True
            ' DisplayIndex is incremented before it is assigned, so the language column is placed
            ' at position 1, not 0.
            DisplayIndex += 1
            currcolumn.DisplayIndex = DisplayIndex

            ApplyColumnStyle(WhichDataGridView.Columns(ColumnNameStartWith & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language))), currcolumn)

        End If

        ' This loop sets Visible on every column regardless of the block above, so ID stays
        ' visible even if the language column is missing.
        For Each currcolumn In WhichDataGridView.Columns
            currcolumn.Visible = (currcolumn.Name = "VarNameL" & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language)) Or currcolumn.Name = "ID")
        Next
        ' Under Mono the bound rows (made again when the grid is first shown) keep the template's 17 pixels
        ' (see ConfigureColumns) and are drawn empty.
        WhichDataGridView.AutoResizeRows()
    End Sub

    ''' <summary>
    ''' Sets the session flag and its checkbox only on the first call. Every call then validates the
    ''' active ELF, and the result variable is not read here.
    ''' </summary>
    Public Sub EnableAutomaticValidation()

        If IxdeLio.Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag = False Then
            IxdeLio.Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag = True
            EditorStartup.CurrentDescriptor.AutomaticValidationIsEnabledDuringCurrentSession.Checked = IxdeLio.Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag
        End If

        Dim validationResult As Boolean = False
        ElfValidationWorkflow.ValidateActiveElf(False, "", validationResult)
    End Sub

    ''' <summary>
    ''' Refills every available-groups grid, including channels and, only when the VirtualChannels
    ''' table exists, virtual channels. For each page whose bound flag is True, it then rebinds that
    ''' page's group columns to its navigator.
    ''' </summary>
    Public Sub RefreshGroupGrids()
        '
        ' Riempie tabelle capostipite
        '
        FillAvailableGroupsGrid(ControlRegistry.GetChannels().CHANNELS_AvailableGroups)
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("VirtualChannels") = True Then FillAvailableGroupsGrid(ControlRegistry.GetVirtualChannels().VIRTUALCHANNELS_AvailableGroups)
        FillAvailableGroupsGrid(ControlRegistry.GetLimits().Limits_AvailableGroups)
        FillAvailableGroupsGrid(ControlRegistry.GetValues().VALUES_AvailableGroups)
        FillAvailableGroupsGrid(ControlRegistry.GetCurvesMain().AvailableGroups)
        FillAvailableGroupsGrid(ControlRegistry.GetSharedAxesMain().AvailableGroups)
        FillAvailableGroupsGrid(ControlRegistry.GetMapsMain().AvailableGroups)
        FillAvailableGroupsGrid(ControlRegistry.GetCuboidsMain().AvailableGroups)

        If ControlRegistry.EditorFlagChannelsBound = True Then
            BindGroupColumns(ControlRegistry.GetChannels().ChannelsNavigator, ControlRegistry.GetChannels().CHANNELS_Groups)
            ' The remove-link button is enabled only when the page's Groups grid has at least one
            ' selected row; zero selected rows disables it.
            ControlRegistry.GetChannels().CHANNELS_eliminaLinkAGruppo.Enabled = (ControlRegistry.GetChannels().CHANNELS_Groups.SelectedRows.Count > 0)
        End If
        ' Virtual channels need two checks, because the table may be absent even though the page
        ' exists, and the flag is read only when the table is present.
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("VirtualChannels") = True Then
            If ControlRegistry.EditorFlagVirtualChannelsBound = True Then
                BindGroupColumns(ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator, ControlRegistry.GetVirtualChannels().VIRTUALCHANNELS_Groups)
                ControlRegistry.GetVirtualChannels().VIRTUALCHANNELS_eliminaLinkAGruppo.Enabled = (ControlRegistry.GetVirtualChannels().VIRTUALCHANNELS_Groups.SelectedRows.Count > 0)
            End If
        End If
        If ControlRegistry.EditorFlagValuesBound = True Then
            BindGroupColumns(ControlRegistry.GetValues().Values_Navigator, ControlRegistry.GetValues().Values_Groups)
            ControlRegistry.GetValues().VALUES_eliminaLinkAGruppo.Enabled = (ControlRegistry.GetValues().Values_Groups.SelectedRows.Count > 0)
        End If
        If ControlRegistry.EditorFlagLimitsBound = True Then
            BindGroupColumns(ControlRegistry.GetLimits().Limits_Navigator, ControlRegistry.GetLimits().Limits_Groups)
            ControlRegistry.GetLimits().LIMITS_EliminaLinkAGruppo.Enabled = (ControlRegistry.GetLimits().Limits_Groups.SelectedRows.Count > 0)
        End If
        If ControlRegistry.EditorFlagCurvesBound = True Then
            BindGroupColumns(ControlRegistry.GetCurvesMain().MyNavigator, ControlRegistry.GetCurvesMain().Groups)
            ControlRegistry.GetCurvesMain().eliminaLinkAGruppo.Enabled = (ControlRegistry.GetCurvesMain().Groups.SelectedRows.Count > 0)
        End If
        If ControlRegistry.EditorFlagSharedAxesBound = True Then
            BindGroupColumns(ControlRegistry.GetSharedAxesMain().MyNavigator, ControlRegistry.GetSharedAxesMain().Groups)
            ControlRegistry.GetSharedAxesMain().eliminaLinkAGruppo.Enabled = (ControlRegistry.GetSharedAxesMain().Groups.SelectedRows.Count > 0)
        End If
        If ControlRegistry.EditorFlagMapsBound = True Then
            BindGroupColumns(ControlRegistry.GetMapsMain().MyNavigator, ControlRegistry.GetMapsMain().Groups)
            ControlRegistry.GetMapsMain().eliminaLinkAGruppo.Enabled = (ControlRegistry.GetMapsMain().Groups.SelectedRows.Count > 0)
        End If
        ' Cuboids is handled last with the same rebind and button rule, driven only by
        ' EditorFlagCuboidsBound.
        If ControlRegistry.EditorFlagCuboidsBound = True Then
            BindGroupColumns(ControlRegistry.GetCuboidsMain().MyNavigator, ControlRegistry.GetCuboidsMain().Groups)
            ControlRegistry.GetCuboidsMain().eliminaLinkAGruppo.Enabled = (ControlRegistry.GetCuboidsMain().Groups.SelectedRows.Count > 0)
        End If
    End Sub
End Module
End Namespace
