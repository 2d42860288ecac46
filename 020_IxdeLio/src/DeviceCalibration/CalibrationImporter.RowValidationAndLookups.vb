' Checks the calibration-variable row selected in a BindingNavigator and marks item 20 of the
' matching channel, virtual-channel or values bar as in error when the row's scaling or formula ID
' is empty or fails the device's existence check. The row accessors read prefixed columns and fall
' back to 0 or an empty string when the row is Nothing. The reset and refresh helpers clear
' ControlRegistry flags, dispose editors from EditorStartup.CurrentDescriptor, refresh navigators
' and clear control bindings. The two extension checks build a set of reserved extensions plus
' MemoryMap IDs and custom calibration extensions, then test a proposed extension against that
' set.
Imports GallaNor
Imports LandaVik
Imports System.Xml
Imports DeviceEditorControlRegistry
Imports DeviceContext
Imports DeviceEditorHost


Namespace DeviceCalibration
Partial Module CalibrationImporter

#Region "Binding"
#Region "CalibrationVariables"


    'SCALING IN THE CELL
    Public Sub ValidateSelectedRow(ByVal Table As String, ByVal NWind As BindingNavigator, ByVal Var As String)

        ' Every following step runs only when there is a binding source with at least one row and
        ' its Position is below Count, so the List lookup at that position cannot go out of range;
        ' otherwise the method does nothing.
        If NWind.BindingSource IsNot Nothing Then
            If NWind.BindingSource.Count > 0 Then
                If NWind.BindingSource IsNot Nothing Then
                    If NWind.BindingSource.Position < NWind.BindingSource.Count Then
                        Dim row As DataRow
                        ' The current list item is taken as a DataRowView and its underlying
                        ' DataRow is used; a list whose items are not DataRowView would make the
                        ' cast throw.
                        row = CType(CType(NWind.BindingSource.List(NWind.BindingSource.Position), DataRowView).Row, DataRow)

                        ' Var is the column-name prefix, so it both chooses the bar to update and
                        ' forms the column names read below; any prefix other than these three
                        ' leaves every bar unchanged.
                        Select Case Var
                            Case "Channel_"

                                ' With Var "Channel_", GetScalingId reads column
                                ' "Channel_ScalingID".
                                Dim ID As String = GetScalingId(row, Var)

                                Dim mEditSelectRowControl As ValnoTix.EditSelectRowControl = Nothing
                                ' Item 20 of the bar is set to the ID first, even when the ID is
                                ' empty, and its error state is decided afterwards.
                                ControlRegistry.GetChannels().ChannelsBar.ChangeItem(20, mEditSelectRowControl, ID, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                ' An empty ID is marked as an error without querying the device; a
                                ' non-empty one is looked up in the ID column of
                                ' CalibrationScalings and the returned Boolean becomes the error
                                ' state as is.
                                If ID = "" Then
                                    ControlRegistry.GetChannels().ChannelsBar.SetItemIsInError(20, True)
                                Else
                                    Dim result As Boolean = ActiveDevice.CurrentDevice.CheckIfThereIsAnErrorBecauseIDDoesNotExist("CalibrationScalings", "ID", ID)
                                    ControlRegistry.GetChannels().ChannelsBar.SetItemIsInError(20, result)
                                End If

                            ' Same flow as the channel case, with the prefix giving column
                            ' "VirtualChannel_ScalingID" and the virtual channels bar as target;
                            ' like the channel case it ignores Table.
                            Case "VirtualChannel_"
                                Dim ID As String = GetScalingId(row, Var)

                                Dim mEditSelectRowControl As ValnoTix.EditSelectRowControl = Nothing
                                ControlRegistry.GetVirtualChannels().VirtualChannelsBar.ChangeItem(20, mEditSelectRowControl, ID, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                If ID = "" Then
                                    ControlRegistry.GetVirtualChannels().VirtualChannelsBar.SetItemIsInError(20, True)
                                Else
                                    Dim result As Boolean = ActiveDevice.CurrentDevice.CheckIfThereIsAnErrorBecauseIDDoesNotExist("CalibrationScalings", "ID", ID)
                                    ControlRegistry.GetVirtualChannels().VirtualChannelsBar.SetItemIsInError(20, result)
                                End If


                            ' Values rows are handled only for table CalibrationValues; any other
                            ' table leaves the values bar unchanged.
                            Case "Var_"
                                If Table = "CalibrationValues" Then
                                    Dim ID As String = GetScalingId(row, Var)

                                    Dim Formula As String = GetFormulaId(row, Var)
                                    ' The scaling item is updated only when the row has no
                                    ' formula; rows with a formula ID are left to
                                    ' FillCalibrationVariablesFormulaDropDown, which covers
                                    ' exactly the non-empty case, so between them the two methods
                                    ' handle both cases.
                                    If Formula = "" Then
                                        Dim mEditSelectRowControl As ValnoTix.EditSelectScalingAndFormulaRowControl = Nothing
                                        ControlRegistry.GetValues().ValuesBar.ChangeItem(20, mEditSelectRowControl, ID, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                        If ID = "" Then
                                            ControlRegistry.GetValues().ValuesBar.SetItemIsInError(20, True)
                                        Else
                                            Dim result As Boolean = ActiveDevice.CurrentDevice.CheckIfThereIsAnErrorBecauseIDDoesNotExist("CalibrationScalings", "ID", ID)
                                            ControlRegistry.GetValues().ValuesBar.SetItemIsInError(20, result)
                                        End If
                                    End If
                                End If

                        End Select

                    End If
                End If
            End If
        End If

    End Sub



    '***********************************************************************************************
    'Function:			GetRepresentationType
    '
    'Description:		Computes and return the Representation Type of the variable
    'Parameters / Returns:
    '		                      e: IN: Row where to get informations
    '               ReturnValue: OUT Representation Type of the variable
    '***********************************************************************************************
    Public Function GetRepresentationType(ByVal e As DataRow) As Integer
        ' The result starts at 0 and stays 0 when the row is Nothing or its table has no
        ' Var_RepresentationType column; this is the only accessor here that checks the column
        ' exists before reading.
        GetRepresentationType = 0
        If Not e Is Nothing Then
            If e.Table.Columns.Contains("Var_RepresentationType") = True Then GetRepresentationType = Int32NonNull(e, "Var_RepresentationType")
        End If
    End Function


    '***********************************************************************************************
    'Function:			GetVariableType
    '
    'Description:		Computes and return the Type of the variable
    'Parameters / Returns:
    '		e: IN: Row where to get informations
    '		ReturnValue: OUT Type of the variable
    '***********************************************************************************************
    Public Function GetVariableType(ByVal e As DataRow) As Integer
        GetVariableType = 0
        If Not e Is Nothing Then
            ' Reads the unprefixed Type column through Int32NonNull; a Nothing row returns the
            ' default 0.
            GetVariableType = Int32NonNull(e, "Type")
        End If
    End Function


    '***********************************************************************************************
    'Function:			GetMonotonicity
    '
    'Description:		Computes and return the Monotonicity of the variable
    'Parameters / Returns:
    '		e: IN: Row where to get informations
    '		ReturnValue: OUT Monotonicity of the variable
    '***********************************************************************************************
    Public Function GetMonotonicity(ByVal e As DataRow, ByVal Var As String) As LandaVik.LorneNex.MonotonicityEnum
        GetMonotonicity = 0
        If Not e Is Nothing Then
            ' The column name is built from the prefix, so Var "Var_" reads "Var_Monotonicity";
            ' the integer is cast to MonotonicityEnum, and a Nothing row returns the enum value 0.
            GetMonotonicity = CType(Int32NonNull(e, Var & "Monotonicity"), LandaVik.LorneNex.MonotonicityEnum)
        End If
    End Function

    '***********************************************************************************************
    'Function:			GetSubType
    '
    'Description:		Computes and return the Descriptor SubType of the variable
    'Parameters / Returns:
    '		e: IN: Row where to get informations
    '		ReturnValue: OUT Descriptor SubType of the variable
    '***********************************************************************************************
    Public Function GetSubType(ByVal e As DataRow) As Integer
        GetSubType = 0
        If Not e Is Nothing Then
            ' Unlike the prefixed accessors, SubType is read from a fixed column name; a Nothing
            ' row returns 0.
            GetSubType = Int32NonNull(e, "SubType")
        End If
    End Function

    '***********************************************************************************************
    'Function:			GetScalingId
    '
    'Description:		Computes and return the Scaling ID of the variable
    'Parameters / Returns:
    '		e:           IN: Row where to get informations
    '		Var:         IN: prefix of the column names
    '               ReturnValue: OUT Scaling ID of the variable
    '***********************************************************************************************
    Public Function GetScalingId(ByVal e As DataRow, ByVal Var As String) As String
        GetScalingId = ""
        If Not e Is Nothing Then
            ' An empty string is the result for a Nothing row, and ValidateSelectedRow treats ""
            ' as a missing scaling ID that puts the item in error.
            GetScalingId = StringaNonNull(e, Var & "ScalingID")
        End If
    End Function

    '***********************************************************************************************
    'Function:			GetFormulaId
    '
    'Description:		Computes and return the Formula ID of the variable
    'Parameters / Returns:
    '		e:           IN: Row where to get informations
    '		Var:         IN: prefix of the column names
    '               ReturnValue: OUT Formula ID of the variable
    '***********************************************************************************************
    Public Function GetFormulaId(ByVal e As DataRow, ByVal Var As String) As String
        GetFormulaId = ""
        If Not e Is Nothing Then
            ' The column name is Var & "FormulaID", for example "Var_FormulaID"; the "" returned
            ' for a Nothing row is what both validation methods treat as no formula.
            GetFormulaId = StringaNonNull(e, Var & "FormulaID")
        End If
    End Function

    Public Sub FillCalibrationVariablesFormulaDropDown(ByVal Table As String, ByVal NWind As BindingNavigator, ByVal Var As String)

        ' Uses the same guards as ValidateSelectedRow; the channel and virtual-channel cases have
        ' no formula handling and fall through without any action.
        If NWind.BindingSource IsNot Nothing Then
            If NWind.BindingSource.Count > 0 Then
                If NWind.BindingSource IsNot Nothing Then
                    If NWind.BindingSource.Position < NWind.BindingSource.Count Then


                        Select Case Var
                            Case "Channel_"


                            Case "VirtualChannel_"


                            Case "Var_"
                                If Table = "CalibrationValues" Then
                                    Dim row As DataRow
                                    ' The row is read only inside the values case, after the table
                                    ' check.
                                    row = CType(CType(NWind.BindingSource.List(NWind.BindingSource.Position), DataRowView).Row, DataRow)

                                    Dim Formula As String = GetFormulaId(row, Var)
                                    ' Only a non-empty formula ID is shown on item 20 and checked,
                                    ' against the ID column of CalibrationFormulas instead of
                                    ' CalibrationScalings; an empty formula leaves the bar as
                                    ' ValidateSelectedRow set it.
                                    If Formula <> "" Then
                                        Dim mEditSelectRowControl As ValnoTix.EditSelectRowControl = Nothing
                                        ControlRegistry.GetValues().ValuesBar.ChangeItem(20, mEditSelectRowControl, Formula, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                                        Dim result As Boolean = ActiveDevice.CurrentDevice.CheckIfThereIsAnErrorBecauseIDDoesNotExist("CalibrationFormulas", "ID", Formula)
                                        ControlRegistry.GetValues().ValuesBar.SetItemIsInError(20, result)
                                    End If
                                End If

                        End Select

                    End If
                End If
            End If
        End If

    End Sub

#End Region

    Public Sub BindIdComboBox(ByVal Table As DataTable, ByVal Box As ComboBox)
        ' The filter is cleared first so the view bound below lists every row of the table,
        ' whatever filter an earlier caller left on the shared DefaultView.
        Table.DefaultView.RowFilter = ""
        Dim View As DataView = Table.DefaultView
        ' The box is disabled while its data source and members change and is enabled at the end
        ' even if it was disabled before the call.
        Box.Enabled = False
        Box.DataSource = View
        ' Both display and value use the ID column, so the selected value equals the shown text.
        Box.DisplayMember = "ID"
        Box.ValueMember = "ID"
        Box.Enabled = True
    End Sub

    Public Sub ResetScalingsBound()
        ControlRegistry.EditorFlagScalingsBound = False
    End Sub

    Public Sub ResetGroupsBound()
        ControlRegistry.EditorFlagGroupsBound = False
    End Sub

    'SCALING
    Public Sub RefreshScalings()
        ' The order is dispose the editor, refresh the navigator, then clear bindings on the
        ' control; RefreshIncrements and RefreshGroups follow the same three steps for their own
        ' editors.
        EditorStartup.CurrentDescriptor.GetScalingsEditor().Dispose()
        ControlRegistry.GetScalings().ScalingsNavigator.Refresh()
        ClearControlDataBindings(ControlRegistry.GetScalings())
    End Sub
    'INCREMENTS
    Public Sub RefreshIncrements()
        EditorStartup.CurrentDescriptor.GetIncrementsEditor().Dispose()
        ControlRegistry.GetIncrements().IncrementsNavigator.Refresh()
        ClearControlDataBindings(ControlRegistry.GetIncrements())
    End Sub
    'GROUPS
    Public Sub RefreshGroups()
        EditorStartup.CurrentDescriptor.GetGroupsEditor().Dispose()
        ControlRegistry.GetGroups().GroupsNavigator.Refresh()
        ClearControlDataBindings(ControlRegistry.GetGroups())
    End Sub

    ''' <summary>
    ''' Resets these eight editor flags together. EditorFlagScalingsBound, EditorFlagGroupsBound and EditorFlagMemoryMapLoaded have
    ''' their own reset methods.
    ''' </summary>
    Public Sub ResetInitFlags()
        ControlRegistry.EditorFlagTypesBound = False
        ControlRegistry.EditorFlagLimitsBound = False
        ControlRegistry.EditorFlagValuesBound = False
        ControlRegistry.EditorFlagCurvesBound = False
        ControlRegistry.EditorFlagSharedAxesBound = False
        ControlRegistry.EditorFlagMapsBound = False
        ControlRegistry.EditorFlagCuboidsBound = False
        ControlRegistry.EditorFlagFormulasBound = False
    End Sub

    '******** Variables
    Public Sub RefreshAllNavigators()
        ' All fourteen sub-controls get Navigator_inizializzato set to False before any editor is
        ' disposed, so every part of curves, shared axes, maps and cuboids is reset, not only the
        ' main ones.
        ControlRegistry.GetCurvesMain().Navigator_inizializzato = False
        ControlRegistry.GetCurvesVar().Navigator_inizializzato = False
        ControlRegistry.GetCurvesBp1().Navigator_inizializzato = False
        ControlRegistry.GetSharedAxesMain().Navigator_inizializzato = False
        ControlRegistry.GetSharedAxesBp1().Navigator_inizializzato = False
        ControlRegistry.GetMapsMain().Navigator_inizializzato = False
        ControlRegistry.GetMapsVar().Navigator_inizializzato = False
        ControlRegistry.GetMapsBp1().Navigator_inizializzato = False
        ControlRegistry.GetMapsBp2().Navigator_inizializzato = False
        ControlRegistry.GetCuboidsMain().Navigator_inizializzato = False
        ControlRegistry.GetCuboidsVar().Navigator_inizializzato = False
        ControlRegistry.GetCuboidsBp1().Navigator_inizializzato = False
        ControlRegistry.GetCuboidsBp2().Navigator_inizializzato = False
        ControlRegistry.GetCuboidsBp3().Navigator_inizializzato = False

        ' Types, limits, formulas and values each follow the same dispose, refresh, clear-bindings
        ' order as the single-editor refresh methods.
        EditorStartup.CurrentDescriptor.GetTypesEditor().Dispose()
        ControlRegistry.GetTypes().TypesNavigator.Refresh()
        ClearControlDataBindings(ControlRegistry.GetTypes())
        ' InitializeLimits runs between the types and limits steps: it empties the limits-type
        ' combo and the device LimitsTypes table and rebuilds BackupData before the limits editor
        ' is disposed.
        InitializeLimits()
        EditorStartup.CurrentDescriptor.GetLimitsEditor().Dispose()
        ControlRegistry.GetLimits().Limits_Navigator.Refresh()
        ClearControlDataBindings(ControlRegistry.GetLimits())
        EditorStartup.CurrentDescriptor.GetFormulasEditor().Dispose()
        ControlRegistry.GetFormulas().Formulas_Navigator.Refresh()
        ClearControlDataBindings(ControlRegistry.GetFormulas())
        EditorStartup.CurrentDescriptor.GetValuesEditor().Dispose()
        ControlRegistry.GetValues().Values_Navigator.Refresh()
        ClearControlDataBindings(ControlRegistry.GetValues())

        EditorStartup.CurrentDescriptor.GetCurvesEditor().Dispose()
        ' For each multi-part editor only the main navigator is refreshed, while bindings are
        ' cleared on every part.
        ControlRegistry.GetCurvesMain().MyNavigator.Refresh()
        ClearControlDataBindings(ControlRegistry.GetCurvesMain())
        ClearControlDataBindings(ControlRegistry.GetCurvesVar())
        ClearControlDataBindings(ControlRegistry.GetCurvesBp1())

        EditorStartup.CurrentDescriptor.GetSharedAxesEditor().Dispose()
        ControlRegistry.GetSharedAxesMain().MyNavigator.Refresh()
        ClearControlDataBindings(ControlRegistry.GetSharedAxesMain())
        ClearControlDataBindings(ControlRegistry.GetSharedAxesBp1())

        EditorStartup.CurrentDescriptor.GetMapsEditor().Dispose()
        ControlRegistry.GetMapsMain().MyNavigator.Refresh()
        ClearControlDataBindings(ControlRegistry.GetMapsMain())
        ClearControlDataBindings(ControlRegistry.GetMapsVar())
        ClearControlDataBindings(ControlRegistry.GetMapsBp1())
        ClearControlDataBindings(ControlRegistry.GetMapsBp2())

        EditorStartup.CurrentDescriptor.GetCuboidsEditor().Dispose()
        ControlRegistry.GetCuboidsMain().MyNavigator.Refresh()
        ClearControlDataBindings(ControlRegistry.GetCuboidsMain())
        ClearControlDataBindings(ControlRegistry.GetCuboidsVar())
        ClearControlDataBindings(ControlRegistry.GetCuboidsBp1())
        ClearControlDataBindings(ControlRegistry.GetCuboidsBp2())
        ClearControlDataBindings(ControlRegistry.GetCuboidsBp3())

    End Sub


    'Metodo di inizializzazione variabile booleana che vale true se è la prima volta che viene stata premuta la tabpage di scelta sorgente valori
    Public Sub InitializeCalibrationVariablesResource()
        ControlRegistry.EditorFlagMemoryMapLoaded = False
    End Sub

    Public Sub RefreshMemoryMap()
        ' Unlike the other refresh methods, no navigator is refreshed here; bindings are cleared
        ' on the memory-map tab page of the current descriptor.
        EditorStartup.CurrentDescriptor.GetMemoryMapEditor().Dispose()
        ClearControlDataBindings(EditorStartup.CurrentDescriptor.TabPageMemoryMap)
    End Sub


    Public Sub InitializeLimits()
        ' Clearing comes first; BackupData is then replaced with the result of
        ' CreateListsOfIDSForLimitsAndCalibrationVariables.
        ClearComboAndTable(ControlRegistry.GetLimits().LIMITS_TYPES_LIST, ActiveDevice.CurrentDevice.LimitsTypes)
        ControlRegistry.BackupData = ActiveDevice.CurrentDevice.CreateListsOfIDSForLimitsAndCalibrationVariables()
    End Sub

    Public Sub ClearComboAndTable(ByVal Box As ComboBox, ByVal Table As DataTable)
        ' DataSource must be cleared before Items.Clear, because a ComboBox throws when its Items
        ' are changed while a DataSource is set.
        Box.DataSource = Nothing
        Box.ValueMember = ""
        Box.Items.Clear()
        Box.Refresh()
        ' Clear removes all rows of the caller's table; setting the parameter to Nothing changes
        ' only the local reference, so the caller still holds the emptied table.
        Table.Clear()
        Table = Nothing
    End Sub

    Public Function IsExtensionUsed(ByVal CurrentExtension As String, ByVal Extension As String) As Boolean
        ' Normalization removes every dot, trims and upper-cases, so " .cdfx" becomes "CDFX"; the
        ' same steps are applied to every value added or compared below.
        Dim NewExtension As String = Extension.Replace(".", "").Trim().ToUpper()
        ' The set ignores case, so the lower-case "a2l" entry still matches "A2L"; each built-in
        ' entry is written with a leading dot that Trim strips.
        Dim Extensions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            ".DES".Trim("."c),
            ".CDS".Trim("."c),
            ".LDS".Trim("."c),
            ".LRN".Trim("."c),
            ".ECF".Trim("."c),
            ".TAB".Trim("."c),
            ".LRNX".Trim("."c),
            ".ECFX".Trim("."c),
            ".TABX".Trim("."c),
            ".CDFX".Trim("."c),
            ".a2l".Trim("."c),
            "XML",
            ".XSLT".Trim("."c),
            ".HTML".Trim("."c),
            ".SDBX".Trim("."c),
            ".WDB".Trim("."c),
            ".WDBX".Trim("."c),
            ".CDB".Trim("."c),
            ".PDB".Trim("."c),
            ".PDBX".Trim("."c),
            ".MDBX".Trim("."c),
            ".XIP".Trim("."c),
            ".ZIP".Trim("."c),
            ".DEV".Trim("."c),
            ".USR".Trim("."c),
            ".WIN".Trim("."c),
            ".CWD".Trim("."c),
            ".ELN".Trim("."c),
            ".SUS".Trim("."c),
            ".INI".Trim("."c),
            ".EDT".Trim("."c),
            ".NTP".Trim("."c),
            ".ELF".Trim("."c),
            ".EST".Trim("."c)
        }

        ' Every MemoryMap ID is added in normalized form, with dots removed and trimmed. A DBNull ID
        ' makes CStr throw.
        For Each row As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows
            Extensions.Add(CStr(row("ID")).Replace(".", "").Trim().ToUpper())
        Next

        ' The custom extension step runs only when CalibrationTypes has that column; a DBNull
        ' value in it would make CStr throw.
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("CustomDescriptorCalibrationExtension") Then
            For Each row As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Rows
                Dim CustomExtension As String = CStr(row("CustomDescriptorCalibrationExtension")).Replace(".", "").Trim().ToUpper()
                ' Emptiness is tested on the normalized value, and the normalized value is what gets
                ' added.
                If CustomExtension <> "" Then Extensions.Add(CustomExtension)
            Next
        End If

        ' The current extension is removed after all sources are added, so it never counts as used
        ' even when it is a built-in one: CurrentExtension ".CDFX" with Extension "cdfx" returns
        ' False.
        Extensions.Remove(CurrentExtension.Replace(".", "").Trim().ToUpper())
        Return Extensions.Contains(NewExtension)
    End Function

    ''' <summary>
    ''' Differs from IsExtensionUsed: the list adds BIN, S19, S28, S37, HEX, HDR, CPT, HDR_ST,
    ''' CPT_ST, CRP and HDP, only MemoryMap rows with CalibrationType 0 contribute, and the current
    ''' extension is skipped only among the custom ones, so ".CDFX" against "cdfx" returns True
    ''' here.
    ''' </summary>
    Public Function HasConflictingExtension(ByVal CurrentExtension As String, ByVal Extension As String) As Boolean
        Dim OldExtension As String = CurrentExtension.Replace(".", "").Trim().ToUpper()
        Dim NewExtension As String = Extension.Replace(".", "").Trim().ToUpper()
        ' This set uses the default case-sensitive comparer and holds raw values, so matching is
        ' done by the normalizing loop at the end rather than by Contains.
        Dim Extensions As New HashSet(Of String) From {
            ".DES".Trim("."c),
            ".CDS".Trim("."c),
            ".LDS".Trim("."c),
            ".LRN".Trim("."c),
            ".ECF".Trim("."c),
            ".TAB".Trim("."c),
            ".LRNX".Trim("."c),
            ".ECFX".Trim("."c),
            ".TABX".Trim("."c),
            ".CDFX".Trim("."c),
            ".a2l".Trim("."c),
            ".BIN".Trim("."c),
            ".S19".Trim("."c),
            ".S28".Trim("."c),
            ".S37".Trim("."c),
            ".HEX".Trim("."c),
            "XML",
            ".XSLT".Trim("."c),
            ".HTML".Trim("."c),
            ".SDBX".Trim("."c),
            ".WDB".Trim("."c),
            ".WDBX".Trim("."c),
            ".CDB".Trim("."c),
            ".PDB".Trim("."c),
            ".PDBX".Trim("."c),
            ".MDBX".Trim("."c),
            ".XIP".Trim("."c),
            ".ZIP".Trim("."c),
            ".DEV".Trim("."c),
            ".USR".Trim("."c),
            ".WIN".Trim("."c),
            ".CWD".Trim("."c),
            ".ELN".Trim("."c),
            ".SUS".Trim("."c),
            ".INI".Trim("."c),
            ".EDT".Trim("."c),
            ".NTP".Trim("."c),
            ".HDR".Trim("."c),
            ".CPT".Trim("."c),
            ".HDR_ST".Trim("."c),
            ".CPT_ST".Trim("."c),
            ".CRP".Trim("."c),
            ".HDP".Trim("."c),
            ".ELF".Trim("."c),
            ".EST".Trim("."c)
        }

        For Each row As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Rows
            ' MemoryMap IDs are added as stored, without normalization; CInt on a DBNull
            ' CalibrationType would throw.
            If CInt(row("CalibrationType")) = 0 Then Extensions.Add(CStr(row("ID")))
        Next

        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("CustomDescriptorCalibrationExtension") Then
            For Each row As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Rows
                Dim CustomExtension As String = CStr(row("CustomDescriptorCalibrationExtension")).Replace(".", "").Trim().ToUpper()
                ' The emptiness and current-extension tests use the normalized value, but the raw
                ' column value is what gets added.
                If CustomExtension <> "" AndAlso CustomExtension <> OldExtension Then Extensions.Add(CStr(row("CustomDescriptorCalibrationExtension")))
            Next
        End If

        ' Each item is normalized before comparing, so a raw entry ".Cfx" matches NewExtension
        ' "CFX"; a scan that finds no match ends in False.
        For Each Item As String In Extensions
            If Item.Replace(".", "").Trim().ToUpper() = NewExtension Then Return True
        Next
        Return False
    End Function


#End Region


End Module
End Namespace
