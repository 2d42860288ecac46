' Builds the name-checking pages of the export form's tab control from the tables of the active
' device's data set. For the Channels table, and for each optional calibration table that is
' present, it creates a CheckNameFormat grid, gives it a list of column rules, loads rows through
' a filter, puts the grid on its tab page, runs the grid's checks and subscribes
' UpdateValidationImages to its validation event. All grids share AsapKeepIds/AsapKeepNames,
' SelectedFormat and LanguageIndex for their column lists, and the optional grids also share one
' filter prefix. The channels grid is built first and is the one made active at the end, after
' which the validation images are refreshed and the tabs are shown again.
Imports DorroLio.IxdeLioSharedFunctionsModule
Imports GallaNor.CommonModuleAC
Imports IxdeLio
Imports DeviceEditorControlRegistry
Imports DeviceCalibration
Imports DeviceContext

Namespace Asap2ExportForms
Partial Friend Class ExportForm
    Inherits Form

    ''' <summary>
    ''' Rebuilds every name-checking grid from scratch, so it can be called again after the device
    ''' data or the export options change. Each call replaces the grid fields with new instances.
    ''' </summary>
    Public Sub BuildCalibrationPages()
        ' Returns before touching the ready flag or the tab control, so during initialization both
        ' keep whatever state they already had.
        If IsInitializing Then Return
        Try

            ' EditorFlagExportPagesReady and the tab control stay off for the whole build and are switched back
            ' on only after the last step. After an exception both keep the values set here.
            ControlRegistry.EditorFlagExportPagesReady = False
            Me.TABS_namesformat.Visible = False

            'Check names page 
            Me.ChannelNameFormat = New CheckNameFormat
            Me.ChannelNameFormat.Name = "channels"
            ' Every grid raises its validation event into the same UpdateValidationImages handler.
            ' One handler therefore refreshes the images for all pages, whichever grid reports.
            AddHandler Me.ChannelNameFormat.NotificainUILaSituazioneDelleValidazioni, AddressOf UpdateValidationImages
            Me.ChannelNameFormat.Dock = DockStyle.Fill
            ' This table is not guarded with Tables.Contains like the others. The
            ' DataTableCollection string indexer returns Nothing for an unknown name, and that
            ' Nothing is then handed to the grid.
            Me.ChannelNameFormat.Tabella = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels")
            ' VB array bounds are upper bounds, so (3) gives 4 slots and (2) gives 3. Example:
            ' with either keep flag set, FactoryName, VarName, ASAPName and the format column fill
            ' slots 0–3. Without the flags, FactoryName, VarName and the format column fill slots
            ' 0–2.
            If AsapKeepIds Or AsapKeepNames Then
                Me.ChannelNameFormat.LegalNamesList = New CheckNameFormat.LegalNames(3) {}
            Else
                Me.ChannelNameFormat.LegalNamesList = New CheckNameFormat.LegalNames(2) {}
            End If
            Dim i As Integer = 0
            ' Slot 0 is the factory name. It is shown but not editable, must be unique and may not
            ' be empty.
            Me.ChannelNameFormat.LegalNamesList(i).Name = "FactoryName"
            Me.ChannelNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing)
            Me.ChannelNameFormat.LegalNamesList(i).Unique = True
            Me.ChannelNameFormat.LegalNamesList(i).Editable = False
            Me.ChannelNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.checkFormEmptyNotAllowed
            Me.ChannelNameFormat.LegalNamesList(i).DisplayIndex = i
            i += 1
            ' The column name carries the language number. Example: LanguageIndex 2 gives Str = "
            ' 2" with a leading sign space, Trim removes the space, and the result is "VarNameL2".
            ' Without Trim the column name would contain a space.
            Me.ChannelNameFormat.LegalNamesList(i).Name = "VarNameL" & Trim(Str(LanguageIndex))
            Me.ChannelNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_NAMES", Nothing)
            Me.ChannelNameFormat.LegalNamesList(i).Unique = True
            Me.ChannelNameFormat.LegalNamesList(i).Editable = True
            Me.ChannelNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.checkFormEmptyNotAllowed
            Me.ChannelNameFormat.LegalNamesList(i).DisplayIndex = i
            ' The ASAP name column exists only when ids or names are kept. It is the only name
            ' column here that may be left empty, although its values must still be unique.
            If AsapKeepIds Or AsapKeepNames Then
                i += 1
                Me.ChannelNameFormat.LegalNamesList(i).Name = "ASAPName"
                Me.ChannelNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_ASAP3", Nothing)
                Me.ChannelNameFormat.LegalNamesList(i).Unique = True
                Me.ChannelNameFormat.LegalNamesList(i).Editable = True
                Me.ChannelNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.checkFormEmptyAllowed
                Me.ChannelNameFormat.LegalNamesList(i).DisplayIndex = i
            End If

            ' In this block the increment sits outside the Select. i therefore advances to the
            ' last slot (2 or 3) even when SelectedFormat matches neither case, and in that case
            ' the slot is left at its default. The later blocks increment inside each Case
            ' instead, but the last slot ends up the same.
            i += 1
            ' The last column depends on the dialog kind: an Exportable column for canale and an
            ' Open column for signal. Neither column is validated (CheckType none).
            Select Case SelectedFormat
                Case ControlRegistry.DialogKind.canale
                    Me.ChannelNameFormat.LegalNamesList(i).Name = "Exportable"
                    Me.ChannelNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_EXPORTABLE", Nothing)
                    Me.ChannelNameFormat.LegalNamesList(i).Unique = True
                    Me.ChannelNameFormat.LegalNamesList(i).Editable = True
                    Me.ChannelNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.none
                    Me.ChannelNameFormat.LegalNamesList(i).DisplayIndex = i
                Case ControlRegistry.DialogKind.signal
                    Me.ChannelNameFormat.LegalNamesList(i).Name = "Open"
                    Me.ChannelNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_OPENVARIABLE", Nothing)
                    Me.ChannelNameFormat.LegalNamesList(i).Unique = True
                    Me.ChannelNameFormat.LegalNamesList(i).Editable = True
                    Me.ChannelNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.none
                    Me.ChannelNameFormat.LegalNamesList(i).DisplayIndex = i
            End Select

            ' The channels grid is loaded with an empty filter argument. The optional grids
            ' instead receive the mas prefix plus the ELFVarType condition.
            Me.ChannelNameFormat.CaricaDati("")
            ' Column widths are looked up by a page key ("Channels", "Values", "SharedAxes",
            ' "Curves", "Maps", "Cuboids"). These keys differ from the data set table names used
            ' above.
            CalibrationImporter.ApplyDataGridColumnWidths("Channels", Me.ChannelNameFormat.SymbolNames)
            ' Clearing the page first means a repeated build shows only the new grid, not the new
            ' grid stacked on the old one.
            Me.NF_Page1.Controls.Clear()
            Me.NF_Page1.Controls.Add(Me.ChannelNameFormat)
            RaiseSharedVarsChangedEvent(Me.ChannelNameFormat)
            ' The checks run only after the data is loaded and the grid is on its page. The result
            ' display and the jump to the first error read what GridErrorChecker found, so their
            ' order matters.
            Me.ChannelNameFormat.GridErrorChecker()
            Me.ChannelNameFormat.ShowCheckResult()
            Me.ChannelNameFormat.ShowFirstError()
            ' The loading flag is cleared only after loading and checking finish, and the same is
            ' done for every grid below.
            Me.ChannelNameFormat.InFaseDiCaricamento = False

            ' This is a row filter prefix shared by all optional grids. Example: if
            ' ExcludedCalibrationIds(0) is "A", the prefix is "(CalibrationTypeID = 'A') And ",
            ' which the later calls complete with "(ELFVarType <> 3)". An empty
            ' ExcludedCalibrationIds array makes index 0 throw here, which ends the build in the
            ' Catch.
            Dim mas As String = "(CalibrationTypeID = '" & ExcludedCalibrationIds(0) & "') And "
            ' The canale case is deliberately empty, so for canale the prefix is kept, as it is
            ' for any other format value.
            Select Case SelectedFormat
                Case ControlRegistry.DialogKind.canale
                Case ControlRegistry.DialogKind.signal
                    ' Only for signal with the first descriptor selected is the prefix dropped.
                    ' The optional grids are then filtered on "(ELFVarType <> 3)" alone.
                    If Me.Descrittori.SelectedIndex = 0 Then
                        mas = ""
                    End If
            End Select

            ' When CalibrationValues is missing, page 2 is left in the tab control with whatever
            ' content it already has, and SymbolFormatSecondary keeps its previous value. Only the
            ' shared axes page is removed when its table is absent.
            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationValues") Then
                Me.SymbolFormatSecondary = New CheckNameFormat
                Me.SymbolFormatSecondary.Name = "values"
                AddHandler Me.SymbolFormatSecondary.NotificainUILaSituazioneDelleValidazioni, AddressOf UpdateValidationImages
                Me.SymbolFormatSecondary.Dock = DockStyle.Fill
                Me.SymbolFormatSecondary.Tabella = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues")
                If AsapKeepIds Or AsapKeepNames Then
                    Me.SymbolFormatSecondary.LegalNamesList = New CheckNameFormat.LegalNames(3) {}
                Else
                    Me.SymbolFormatSecondary.LegalNamesList = New CheckNameFormat.LegalNames(2) {}
                End If
                ' i is reset for each grid because one counter is reused across all the column
                ' lists.
                i = 0
                Me.SymbolFormatSecondary.LegalNamesList(i).Name = "FactoryName"
                Me.SymbolFormatSecondary.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing)
                Me.SymbolFormatSecondary.LegalNamesList(i).Unique = True
                Me.SymbolFormatSecondary.LegalNamesList(i).Editable = False
                Me.SymbolFormatSecondary.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.checkFormEmptyNotAllowed
                Me.SymbolFormatSecondary.LegalNamesList(i).DisplayIndex = i
                i += 1
                Me.SymbolFormatSecondary.LegalNamesList(i).Name = "VarNameL" & Trim(Str(LanguageIndex))
                Me.SymbolFormatSecondary.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_NAMES", Nothing)
                Me.SymbolFormatSecondary.LegalNamesList(i).Unique = True
                Me.SymbolFormatSecondary.LegalNamesList(i).Editable = True
                Me.SymbolFormatSecondary.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.checkFormEmptyNotAllowed
                Me.SymbolFormatSecondary.LegalNamesList(i).DisplayIndex = i
                If AsapKeepIds Or AsapKeepNames Then
                    i += 1
                    Me.SymbolFormatSecondary.LegalNamesList(i).Name = "ASAPName"
                    Me.SymbolFormatSecondary.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_ASAP3", Nothing)
                    Me.SymbolFormatSecondary.LegalNamesList(i).Unique = True
                    Me.SymbolFormatSecondary.LegalNamesList(i).Editable = True
                    Me.SymbolFormatSecondary.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.checkFormEmptyAllowed
                    Me.SymbolFormatSecondary.LegalNamesList(i).DisplayIndex = i
                End If

                ' Here i is incremented inside each Case. For an unmatched SelectedFormat, i stays
                ' on the VarName or ASAPName slot and the last array slot keeps its default.
                Select Case SelectedFormat
                    Case ControlRegistry.DialogKind.canale
                        i += 1
                        Me.SymbolFormatSecondary.LegalNamesList(i).Name = "Exportable"
                        Me.SymbolFormatSecondary.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_EXPORTABLE", Nothing)
                        Me.SymbolFormatSecondary.LegalNamesList(i).Unique = True
                        Me.SymbolFormatSecondary.LegalNamesList(i).Editable = True
                        Me.SymbolFormatSecondary.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.none
                        Me.SymbolFormatSecondary.LegalNamesList(i).DisplayIndex = i
                    Case ControlRegistry.DialogKind.signal
                        i += 1
                        Me.SymbolFormatSecondary.LegalNamesList(i).Name = "Open"
                        Me.SymbolFormatSecondary.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_OPENVARIABLE", Nothing)
                        Me.SymbolFormatSecondary.LegalNamesList(i).Unique = True
                        Me.SymbolFormatSecondary.LegalNamesList(i).Editable = True
                        Me.SymbolFormatSecondary.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.none
                        Me.SymbolFormatSecondary.LegalNamesList(i).DisplayIndex = i
                End Select

                ' Example with canale and id "A": the filter is "(CalibrationTypeID = 'A') And
                ' (ELFVarType <> 3)". With signal and descriptor index 0 it is "(ELFVarType <>
                ' 3)".
                Me.SymbolFormatSecondary.CaricaDati(mas & "(ELFVarType <> 3)")
                CalibrationImporter.ApplyDataGridColumnWidths("Values", Me.SymbolFormatSecondary.SymbolNames)
                Me.NF_Page2.Controls.Clear()
                Me.NF_Page2.Controls.Add(Me.SymbolFormatSecondary)
                RaiseSharedVarsChangedEvent(Me.SymbolFormatSecondary)
                Me.SymbolFormatSecondary.GridErrorChecker()
                Me.SymbolFormatSecondary.ShowCheckResult()
                Me.SymbolFormatSecondary.ShowFirstError()
                Me.SymbolFormatSecondary.InFaseDiCaricamento = False
            End If

            ' Shared axes are built third but placed on NF_Page6. Tab order therefore follows the
            ' designer's pages, not the order of building.
            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationSharedAxes") Then
                Me.SharedAxesNameFormat = New CheckNameFormat
                Me.SharedAxesNameFormat.Name = "sharedaxes"
                AddHandler Me.SharedAxesNameFormat.NotificainUILaSituazioneDelleValidazioni, AddressOf UpdateValidationImages
                Me.SharedAxesNameFormat.Dock = DockStyle.Fill
                Me.SharedAxesNameFormat.Tabella = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationSharedAxes")
                If AsapKeepIds Or AsapKeepNames Then
                    Me.SharedAxesNameFormat.LegalNamesList = New CheckNameFormat.LegalNames(3) {}
                Else
                    Me.SharedAxesNameFormat.LegalNamesList = New CheckNameFormat.LegalNames(2) {}
                End If
                i = 0
                Me.SharedAxesNameFormat.LegalNamesList(i).Name = "FactoryName"
                Me.SharedAxesNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing)
                Me.SharedAxesNameFormat.LegalNamesList(i).Unique = True
                Me.SharedAxesNameFormat.LegalNamesList(i).Editable = False
                Me.SharedAxesNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.checkFormEmptyNotAllowed
                Me.SharedAxesNameFormat.LegalNamesList(i).DisplayIndex = i
                i += 1
                Me.SharedAxesNameFormat.LegalNamesList(i).Name = "VarNameL" & Trim(Str(LanguageIndex))
                Me.SharedAxesNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_NAMES", Nothing)
                Me.SharedAxesNameFormat.LegalNamesList(i).Unique = True
                Me.SharedAxesNameFormat.LegalNamesList(i).Editable = True
                Me.SharedAxesNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.checkFormEmptyNotAllowed
                Me.SharedAxesNameFormat.LegalNamesList(i).DisplayIndex = i
                If AsapKeepIds Or AsapKeepNames Then
                    i += 1
                    Me.SharedAxesNameFormat.LegalNamesList(i).Name = "ASAPName"
                    Me.SharedAxesNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_ASAP3", Nothing)
                    Me.SharedAxesNameFormat.LegalNamesList(i).Unique = True
                    Me.SharedAxesNameFormat.LegalNamesList(i).Editable = True
                    Me.SharedAxesNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.checkFormEmptyAllowed
                    Me.SharedAxesNameFormat.LegalNamesList(i).DisplayIndex = i
                End If

                Select Case SelectedFormat
                    Case ControlRegistry.DialogKind.canale
                        i += 1
                        Me.SharedAxesNameFormat.LegalNamesList(i).Name = "Exportable"
                        Me.SharedAxesNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_EXPORTABLE", Nothing)
                        Me.SharedAxesNameFormat.LegalNamesList(i).Unique = True
                        Me.SharedAxesNameFormat.LegalNamesList(i).Editable = True
                        Me.SharedAxesNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.none
                        Me.SharedAxesNameFormat.LegalNamesList(i).DisplayIndex = i
                    Case ControlRegistry.DialogKind.signal
                        i += 1
                        Me.SharedAxesNameFormat.LegalNamesList(i).Name = "Open"
                        Me.SharedAxesNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_OPENVARIABLE", Nothing)
                        Me.SharedAxesNameFormat.LegalNamesList(i).Unique = True
                        Me.SharedAxesNameFormat.LegalNamesList(i).Editable = True
                        Me.SharedAxesNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.none
                        Me.SharedAxesNameFormat.LegalNamesList(i).DisplayIndex = i
                End Select
                ' The shared axes grid uses the same filter as the values, curves, maps and
                ' cuboids grids.
                Me.SharedAxesNameFormat.CaricaDati(mas & "(ELFVarType <> 3)")
                CalibrationImporter.ApplyDataGridColumnWidths("SharedAxes", Me.SharedAxesNameFormat.SymbolNames)
                Me.NF_Page6.Controls.Clear()
                Me.NF_Page6.Controls.Add(Me.SharedAxesNameFormat)
                RaiseSharedVarsChangedEvent(Me.SharedAxesNameFormat)
                Me.SharedAxesNameFormat.GridErrorChecker()
                Me.SharedAxesNameFormat.ShowCheckResult()
                Me.SharedAxesNameFormat.ShowFirstError()
                Me.SharedAxesNameFormat.InFaseDiCaricamento = False
            Else
                ' Nothing in this method adds NF_Page6 back. After one build without shared axes,
                ' the page stays out of the tab control for later builds, even if the table
                ' appears.
                Me.TABS_namesformat.TabPages.Remove(Me.NF_Page6)
            End If

            ' Curves follow the same steps as the values grid. When the table is missing, NF_Page3
            ' is left as it is.
            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationCurves") Then
                Me.CurveNameFormat = New CheckNameFormat
                Me.CurveNameFormat.Name = "curves"
                AddHandler Me.CurveNameFormat.NotificainUILaSituazioneDelleValidazioni, AddressOf UpdateValidationImages
                Me.CurveNameFormat.Dock = DockStyle.Fill
                Me.CurveNameFormat.Tabella = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCurves")
                If AsapKeepIds Or AsapKeepNames Then
                    Me.CurveNameFormat.LegalNamesList = New CheckNameFormat.LegalNames(3) {}
                Else
                    Me.CurveNameFormat.LegalNamesList = New CheckNameFormat.LegalNames(2) {}
                End If
                i = 0
                Me.CurveNameFormat.LegalNamesList(i).Name = "FactoryName"
                Me.CurveNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing)
                Me.CurveNameFormat.LegalNamesList(i).Unique = True
                Me.CurveNameFormat.LegalNamesList(i).Editable = False
                Me.CurveNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.checkFormEmptyNotAllowed
                Me.CurveNameFormat.LegalNamesList(i).DisplayIndex = i
                i += 1
                Me.CurveNameFormat.LegalNamesList(i).Name = "VarNameL" & Trim(Str(LanguageIndex))
                Me.CurveNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_NAMES", Nothing)
                Me.CurveNameFormat.LegalNamesList(i).Unique = True
                Me.CurveNameFormat.LegalNamesList(i).Editable = True
                Me.CurveNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.checkFormEmptyNotAllowed
                Me.CurveNameFormat.LegalNamesList(i).DisplayIndex = i
                If AsapKeepIds Or AsapKeepNames Then
                    i += 1
                    Me.CurveNameFormat.LegalNamesList(i).Name = "ASAPName"
                    Me.CurveNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_ASAP3", Nothing)
                    Me.CurveNameFormat.LegalNamesList(i).Unique = True
                    Me.CurveNameFormat.LegalNamesList(i).Editable = True
                    Me.CurveNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.checkFormEmptyAllowed
                    Me.CurveNameFormat.LegalNamesList(i).DisplayIndex = i
                End If

                Select Case SelectedFormat
                    Case ControlRegistry.DialogKind.canale
                        i += 1
                        Me.CurveNameFormat.LegalNamesList(i).Name = "Exportable"
                        Me.CurveNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_EXPORTABLE", Nothing)
                        Me.CurveNameFormat.LegalNamesList(i).Unique = True
                        Me.CurveNameFormat.LegalNamesList(i).Editable = True
                        Me.CurveNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.none
                        Me.CurveNameFormat.LegalNamesList(i).DisplayIndex = i
                    Case ControlRegistry.DialogKind.signal
                        i += 1
                        Me.CurveNameFormat.LegalNamesList(i).Name = "Open"
                        Me.CurveNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_OPENVARIABLE", Nothing)
                        Me.CurveNameFormat.LegalNamesList(i).Unique = True
                        Me.CurveNameFormat.LegalNamesList(i).Editable = True
                        Me.CurveNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.none
                        Me.CurveNameFormat.LegalNamesList(i).DisplayIndex = i
                End Select
                ' The same prefix-plus-ELFVarType filter is applied, so changing mas affects every
                ' optional grid at once.
                Me.CurveNameFormat.CaricaDati(mas & "(ELFVarType <> 3)")
                CalibrationImporter.ApplyDataGridColumnWidths("Curves", Me.CurveNameFormat.SymbolNames)
                Me.NF_Page3.Controls.Clear()
                Me.NF_Page3.Controls.Add(Me.CurveNameFormat)
                RaiseSharedVarsChangedEvent(Me.CurveNameFormat)
                Me.CurveNameFormat.GridErrorChecker()
                Me.CurveNameFormat.ShowCheckResult()
                Me.CurveNameFormat.ShowFirstError()
                Me.CurveNameFormat.InFaseDiCaricamento = False
            End If

            ' Maps are built the same way onto NF_Page4. A missing table leaves the page in place.
            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationMaps") Then
                Me.MapNameFormat = New CheckNameFormat
                Me.MapNameFormat.Name = "maps"
                AddHandler Me.MapNameFormat.NotificainUILaSituazioneDelleValidazioni, AddressOf UpdateValidationImages
                Me.MapNameFormat.Dock = DockStyle.Fill
                Me.MapNameFormat.Tabella = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationMaps")
                If AsapKeepIds Or AsapKeepNames Then
                    Me.MapNameFormat.LegalNamesList = New CheckNameFormat.LegalNames(3) {}
                Else
                    Me.MapNameFormat.LegalNamesList = New CheckNameFormat.LegalNames(2) {}
                End If
                i = 0
                Me.MapNameFormat.LegalNamesList(i).Name = "FactoryName"
                Me.MapNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing)
                Me.MapNameFormat.LegalNamesList(i).Unique = True
                Me.MapNameFormat.LegalNamesList(i).Editable = False
                Me.MapNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.checkFormEmptyNotAllowed
                Me.MapNameFormat.LegalNamesList(i).DisplayIndex = i
                i += 1
                Me.MapNameFormat.LegalNamesList(i).Name = "VarNameL" & Trim(Str(LanguageIndex))
                Me.MapNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_NAMES", Nothing)
                Me.MapNameFormat.LegalNamesList(i).Unique = True
                Me.MapNameFormat.LegalNamesList(i).Editable = True
                Me.MapNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.checkFormEmptyNotAllowed
                Me.MapNameFormat.LegalNamesList(i).DisplayIndex = i
                If AsapKeepIds Or AsapKeepNames Then
                    i += 1
                    Me.MapNameFormat.LegalNamesList(i).Name = "ASAPName"
                    Me.MapNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_ASAP3", Nothing)
                    Me.MapNameFormat.LegalNamesList(i).Unique = True
                    Me.MapNameFormat.LegalNamesList(i).Editable = True
                    Me.MapNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.checkFormEmptyAllowed
                    Me.MapNameFormat.LegalNamesList(i).DisplayIndex = i
                End If

                Select Case SelectedFormat
                    Case ControlRegistry.DialogKind.canale
                        i += 1
                        Me.MapNameFormat.LegalNamesList(i).Name = "Exportable"
                        Me.MapNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_EXPORTABLE", Nothing)
                        Me.MapNameFormat.LegalNamesList(i).Unique = True
                        Me.MapNameFormat.LegalNamesList(i).Editable = True
                        Me.MapNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.none
                        Me.MapNameFormat.LegalNamesList(i).DisplayIndex = i
                    Case ControlRegistry.DialogKind.signal
                        i += 1
                        Me.MapNameFormat.LegalNamesList(i).Name = "Open"
                        Me.MapNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_OPENVARIABLE", Nothing)
                        Me.MapNameFormat.LegalNamesList(i).Unique = True
                        Me.MapNameFormat.LegalNamesList(i).Editable = True
                        Me.MapNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.none
                        Me.MapNameFormat.LegalNamesList(i).DisplayIndex = i
                End Select
                ' The maps grid is loaded with the same shared filter.
                Me.MapNameFormat.CaricaDati(mas & "(ELFVarType <> 3)")
                CalibrationImporter.ApplyDataGridColumnWidths("Maps", Me.MapNameFormat.SymbolNames)
                Me.NF_Page4.Controls.Clear()
                Me.NF_Page4.Controls.Add(Me.MapNameFormat)
                RaiseSharedVarsChangedEvent(Me.MapNameFormat)
                Me.MapNameFormat.GridErrorChecker()
                Me.MapNameFormat.ShowCheckResult()
                Me.MapNameFormat.ShowFirstError()
                Me.MapNameFormat.InFaseDiCaricamento = False
            End If

            ' Cuboids are built the same way onto NF_Page5. A missing table leaves the page in
            ' place.
            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationCuboids") Then
                Me.CuboidNameFormat = New CheckNameFormat
                Me.CuboidNameFormat.Name = "cuboids"
                AddHandler Me.CuboidNameFormat.NotificainUILaSituazioneDelleValidazioni, AddressOf UpdateValidationImages
                Me.CuboidNameFormat.Dock = DockStyle.Fill
                Me.CuboidNameFormat.Tabella = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCuboids")
                If AsapKeepIds Or AsapKeepNames Then
                    Me.CuboidNameFormat.LegalNamesList = New CheckNameFormat.LegalNames(3) {}
                Else
                    Me.CuboidNameFormat.LegalNamesList = New CheckNameFormat.LegalNames(2) {}
                End If
                i = 0
                Me.CuboidNameFormat.LegalNamesList(i).Name = "FactoryName"
                Me.CuboidNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing)
                Me.CuboidNameFormat.LegalNamesList(i).Unique = True
                Me.CuboidNameFormat.LegalNamesList(i).Editable = False
                Me.CuboidNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.checkFormEmptyNotAllowed
                Me.CuboidNameFormat.LegalNamesList(i).DisplayIndex = i
                i += 1
                Me.CuboidNameFormat.LegalNamesList(i).Name = "VarNameL" & Trim(Str(LanguageIndex))
                Me.CuboidNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_NAMES", Nothing)
                Me.CuboidNameFormat.LegalNamesList(i).Unique = True
                Me.CuboidNameFormat.LegalNamesList(i).Editable = True
                Me.CuboidNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.checkFormEmptyNotAllowed
                Me.CuboidNameFormat.LegalNamesList(i).DisplayIndex = i
                If AsapKeepIds Or AsapKeepNames Then
                    i += 1
                    Me.CuboidNameFormat.LegalNamesList(i).Name = "ASAPName"
                    Me.CuboidNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_ASAP3", Nothing)
                    Me.CuboidNameFormat.LegalNamesList(i).Unique = True
                    Me.CuboidNameFormat.LegalNamesList(i).Editable = True
                    Me.CuboidNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.checkFormEmptyAllowed
                    Me.CuboidNameFormat.LegalNamesList(i).DisplayIndex = i
                End If

                Select Case SelectedFormat
                    Case ControlRegistry.DialogKind.canale
                        i += 1
                        Me.CuboidNameFormat.LegalNamesList(i).Name = "Exportable"
                        Me.CuboidNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_EXPORTABLE", Nothing)
                        Me.CuboidNameFormat.LegalNamesList(i).Unique = True
                        Me.CuboidNameFormat.LegalNamesList(i).Editable = True
                        Me.CuboidNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.none
                        Me.CuboidNameFormat.LegalNamesList(i).DisplayIndex = i
                    Case ControlRegistry.DialogKind.signal
                        i += 1
                        Me.CuboidNameFormat.LegalNamesList(i).Name = "Open"
                        Me.CuboidNameFormat.LegalNamesList(i).InterfaceName = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_OPENVARIABLE", Nothing)
                        Me.CuboidNameFormat.LegalNamesList(i).Unique = True
                        Me.CuboidNameFormat.LegalNamesList(i).Editable = True
                        Me.CuboidNameFormat.LegalNamesList(i).CheckType = CheckNameFormat.Checktypeenum.none
                        Me.CuboidNameFormat.LegalNamesList(i).DisplayIndex = i
                End Select
                ' The cuboids grid is loaded with the same shared filter.
                Me.CuboidNameFormat.CaricaDati(mas & "(ELFVarType <> 3)")
                CalibrationImporter.ApplyDataGridColumnWidths("Cuboids", Me.CuboidNameFormat.SymbolNames)
                Me.NF_Page5.Controls.Clear()
                Me.NF_Page5.Controls.Add(Me.CuboidNameFormat)
                RaiseSharedVarsChangedEvent(Me.CuboidNameFormat)
                Me.CuboidNameFormat.GridErrorChecker()
                Me.CuboidNameFormat.ShowCheckResult()
                Me.CuboidNameFormat.ShowFirstError()
                Me.CuboidNameFormat.InFaseDiCaricamento = False
            End If

            ' The channels grid is the only one that is always created in this call, so it can be
            ' made active without a null check.
            SetActiveChecker(Me.ChannelNameFormat)
            ' One direct refresh after all grids exist makes the images cover every page, whether
            ' or not any grid raised its event while it was loading.
            UpdateValidationImages()
            ' The tabs become visible only after every page is built and checked.
            Me.TABS_namesformat.Visible = True
            ' The ready flag is raised last, after the tabs are shown.
            ControlRegistry.EditorFlagExportPagesReady = True
        Catch ex As Exception
            ' Only the message is logged and the exception is not rethrown. A caller can tell that
            ' the build failed only from EditorFlagExportPagesReady still being False.
            SuperDebugPrintError(ex.Message)
        End Try
    End Sub
End Class
End Namespace
