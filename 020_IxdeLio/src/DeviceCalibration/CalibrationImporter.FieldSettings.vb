' Supports the calibration editor by binding the cuboid calibration table to its editing controls,
' keeping per-table field settings in step with the device's data tables, and writing text box
' edits back to data rows. RefreshCalibrationView filters the CalibrationCuboids table to the
' active calibration type and drives one BindingSource shared by the main array control, its
' navigator and its grid. PrepareCalibrationData builds ControlRegistry.DeviceSettingsDataSet from
' the settings file when one exists. It then reconciles a "_FieldSettings" table of
' Name/Inheritable rows against the columns of each device table. SaveInheritableFieldSettings
' reads those tables, so PrepareCalibrationData has to run first.
Imports System.IO
Imports GallaNor.CommonModuleAC
Imports DeviceEditorControlRegistry
Imports DeviceContext
Imports DeviceEditorHost
Imports Startup

Namespace DeviceCalibration
Partial Module CalibrationImporter

    ''' <summary>
    ''' Clears the bound flag and every cuboid control's Navigator_inizializzato flag and hides the
    ''' main control before rebinding. If there is no valid type row or no CalibrationCuboids table,
    ''' the flags stay False and the control stays hidden.
    ''' </summary>
    Public Sub RefreshCalibrationView()
        ControlRegistry.EditorFlagCuboidsBound = False
        ControlRegistry.GetCuboidsMain().Navigator_inizializzato = False
        ControlRegistry.GetCuboidsVar().Navigator_inizializzato = False
        ControlRegistry.GetCuboidsBp1().Navigator_inizializzato = False
        ControlRegistry.GetCuboidsBp2().Navigator_inizializzato = False
        ControlRegistry.GetCuboidsBp3().Navigator_inizializzato = False
        ControlRegistry.GetCuboidsMain().Visible = False

        Dim ValidTypeRowFlag As Boolean = HasValidCurrentTypeRow()
        If ValidTypeRowFlag And ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationCuboids") Then
            ' The array controls are enabled only when at least one row belongs to the active
            ' type. Single quotes are doubled for the filter syntax, so a type named a'b yields
            ' CalibrationTypeID='a''b'.
            SetArrayControlsEnabled(ControlRegistry.GetCuboidsMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCuboids").Select("CalibrationTypeID='" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'").Length > 0)
            ' The filter is set on the table's DefaultView, so anything else bound to that view
            ' sees only the active type's rows as well.
            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCuboids").DefaultView.RowFilter = "CalibrationTypeID='" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'"
            Dim MyCalibrationDataView As DataView = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCuboids").DefaultView
            ' A new BindingSource is created on each refresh and stored on the descriptor. The
            ' navigator and BindArrayTypeControl read it back from there, so moving the navigator
            ' moves the grid and the Type text box together.
            EditorStartup.CurrentDescriptor.SetCuboidsSource(New BindingSource With {.DataSource = MyCalibrationDataView})
            ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource = EditorStartup.CurrentDescriptor.GetCuboidsSource()
            ControlRegistry.GetCuboidsMain().MyNavigator.Refresh()
            BindArrayTypeControl(ControlRegistry.GetCuboidsMain(), EditorStartup.CurrentDescriptor.GetCuboidsSource(), ControlRegistry.GetCuboidsMain().MyNavigator)
            ' The group link removal is enabled only while at least one group row is selected.
            ControlRegistry.GetCuboidsMain().eliminaLinkAGruppo.Enabled = (ControlRegistry.GetCuboidsMain().Groups.SelectedRows.Count > 0)
            ' Each variable and breakpoint control is refreshed with the column prefix that
            ' selects its own fields.
            ControlRegistry.GetCuboidsMain().AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetCuboidsVar(), "Var_")
            ControlRegistry.GetCuboidsMain().AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetCuboidsBp1(), "BreakPoint1_")
            ControlRegistry.GetCuboidsMain().AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetCuboidsBp2(), "BreakPoint2_")
            ControlRegistry.GetCuboidsMain().AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetCuboidsBp3(), "BreakPoint3_")
            UpdateAddressStatus(ControlRegistry.GetCuboidsMain().MyNavigator, ControlRegistry.GetCuboidsMain())
            UpdateArraySize(ControlRegistry.GetCuboidsMain().MyNavigator, "CalibrationCuboids", ControlRegistry.GetCuboidsMain())
            ' The flags are set back to True only after all binding, address-status and size
            ' updates are done.
            ControlRegistry.EditorFlagCuboidsBound = True
            ControlRegistry.GetCuboidsMain().Navigator_inizializzato = True
            ControlRegistry.GetCuboidsVar().Navigator_inizializzato = True
            ControlRegistry.GetCuboidsBp1().Navigator_inizializzato = True
            ControlRegistry.GetCuboidsBp2().Navigator_inizializzato = True
            ControlRegistry.GetCuboidsBp3().Navigator_inizializzato = True
            ControlRegistry.GetCuboidsMain().Visible = True
            EditorStartup.CurrentDescriptor.TabPageCalibrationCuboids.Enabled = True

            ' Loads the record at the navigator's current position once the view is bound and
            ' visible.
            ControlRegistry.GetCuboidsMain().LoadDataOfCurrentCalibrationArrayRecord()
        End If

    End Sub

    ''' <summary>
    ''' Binds the whole-array grid and the Type text box to the same BindingSource, then binds the
    ''' group columns through the navigator. DataBindings is cleared first because adding a second
    ''' Text binding to the same control throws an ArgumentException.
    ''' </summary>
    Public Sub BindArrayTypeControl(ByVal MyArrayContainerControlObj As IxdeLio.ArrayContainerControl, ByVal MyBindingSourceObj As BindingSource, ByVal MyNavigatorObj As BindingNavigator)
        BindSuperGrid(MyArrayContainerControlObj.ARRAY_ALL, MyBindingSourceObj)
        MyArrayContainerControlObj.ArrayTypeJocker.DataBindings.Clear()
        MyArrayContainerControlObj.ArrayTypeJocker.DataBindings.Add("Text", MyBindingSourceObj, "Type")
        MyArrayContainerControlObj.Refresh()
        BindGroupColumns(MyNavigatorObj, MyArrayContainerControlObj.Groups)
    End Sub


    ''' <summary>
    ''' Adds one grid column for each language variant of ColumnName that exists in the table, with
    ''' the selected language first. For example, ColumnName "Desc" with selected language 2 and
    ''' LanguageNames indexed 0..3 gives columns Desc2, Desc0, Desc1, Desc3, each with its
    ''' LanguageNames entry as the header.
    ''' </summary>
    Public Sub AddLanguageColumns(ByVal MyDataTable As DataTable, ByVal ColumnName As String, ByVal DataGridObj As DataGridView)
        With DataGridObj
            ' Str puts a leading space before non-negative numbers, so Trim is needed to produce
            ' "Desc2" and not "Desc 2".
            If MyDataTable.Columns.Contains(ColumnName & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language))) Then
                .Columns.Add(ColumnName & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language)), IxdeLio.Generico.SharedVars.LanguageNames(IxdeLio.Generico.SharedVars.extern_Selected_Language))
                .Columns(.Columns.Count - 1).DataPropertyName = ColumnName & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language))
            End If
            For i As Integer = 0 To UBound(IxdeLio.Generico.SharedVars.LanguageNames)
                ' The selected language was already added above, so this index is skipped here
                ' through the empty branch.
                If i = IxdeLio.Generico.SharedVars.extern_Selected_Language Then
                Else
                    If MyDataTable.Columns.Contains(ColumnName & Trim(Str(i))) Then
                        .Columns.Add(ColumnName & Trim(Str(i)), IxdeLio.Generico.SharedVars.LanguageNames(i))
                        .Columns(.Columns.Count - 1).DataPropertyName = ColumnName & Trim(Str(i))
                    End If
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Starts from an empty DeviceSettings dataset, loads the settings file if it exists, and then
    ''' makes sure every field-settings table is present and complete.
    ''' </summary>
    Public Sub PrepareCalibrationData()
        ControlRegistry.DeviceSettingsDataSet = New DataSet With {.DataSetName = "DeviceSettings"}
        If File.Exists(StartupModule.GetDeviceSettingsPath()) Then
            Try
                Dim VirtualIOSnapshot As Boolean = False
                Dim CRCFLAG As Boolean = False
                Dim TraceOnFile As Boolean = False
                IxdeLio.Generico.SharedVars.JalvaNoObj.MyRead_GENERAL_MACRO(IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, 7, CType(IxdeLio.Generico.SharedVars.MyAlterParameter, Integer), ControlRegistry.DeviceSettingsDataSet, StartupModule.GetDeviceSettingsPath(), CRCFLAG, VirtualIOSnapshot, TraceOnFile)
            Catch ex As Exception
                SuperDebugPrintError(ex.Message)
                ' Any failure while reading deletes the settings file and discards whatever was
                ' partly loaded. The Ensure calls below then rebuild all tables from default
                ' values.
                File.Delete(StartupModule.GetDeviceSettingsPath())
                ControlRegistry.DeviceSettingsDataSet = New DataSet With {.DataSetName = "DeviceSettings"}
            End Try
        End If

        EnsureChannelsFieldSettings()
        EnsureVirtualChannelsFieldSettings()
        EnsureFieldSettingsTable("CalibrationValues")
        EnsureFieldSettingsTable("CalibrationCurves")
        EnsureFieldSettingsTable("CalibrationSharedAxes")
        EnsureFieldSettingsTable("CalibrationMaps")
        EnsureFieldSettingsTable("CalibrationCuboids")
    End Sub

    ''' <summary>
    ''' Reconciles the field-settings table for ArrayType with the columns of the device table of
    ''' the same name. It adds a row with a default Inheritable value for each new column and
    ''' deletes rows whose column no longer exists. It does nothing when the device has no such
    ''' table.
    ''' </summary>
    Public Sub EnsureFieldSettingsTable(ByVal ArrayType As String)
        If Not ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains(ArrayType) Then Exit Sub
        Dim MyDataTable As DataTable
        If ControlRegistry.DeviceSettingsDataSet.Tables.Contains(ArrayType & "_FieldSettings") Then
            MyDataTable = ControlRegistry.DeviceSettingsDataSet.Tables(ArrayType & "_FieldSettings") 'ci sara gia la tabella ma potrebbero mancare campi
        Else 'il database deve essere  creato
            MyDataTable = New DataTable With {.TableName = ArrayType & "_FieldSettings"}
        End If

        ' An existing table may lack these columns, so each one is added only if missing.
        If MyDataTable.Columns.Contains("Name") = False Then MyDataTable.Columns.Add(AggiungiCampo("Name", ECTSCLibrary.ColumnType.stringa, Nothing))
        If MyDataTable.Columns.Contains("Inheritable") = False Then MyDataTable.Columns.Add(AggiungiCampo("Inheritable", ECTSCLibrary.ColumnType.BooleanType, Nothing))

        ' Nested linear search: each device column is looked up by name among the existing
        ' settings rows.
        For Each MyColumn As DataColumn In ActiveDevice.CurrentDevice.DeviceDataSet.Tables(ArrayType).Columns
            Dim FOUNDFLAG As Boolean = False
            For Each RowObj As DataRow In MyDataTable.Rows
                If CStr(RowObj("Name")) = MyColumn.ColumnName Then
                    FOUNDFLAG = True
                    Exit For
                End If
            Next
            If FOUNDFLAG = False Then
                Dim MyNewRow As DataRow = MyDataTable.NewRow
                MyNewRow("Name") = MyColumn.ColumnName
                ' Inheritable defaults to True unless the column name contains one of these
                ' substrings anywhere. For example, "MinValue" gives True, while "Desc1" and
                ' "BaseAddress" give False.
                If InStr(MyColumn.ColumnName, "VarName") = 0 And InStr(MyColumn.ColumnName, "Desc") = 0 _
                    And InStr(MyColumn.ColumnName, "FactoryName") = 0 _
                    And InStr(MyColumn.ColumnName, "Address") = 0 _
                    And InStr(MyColumn.ColumnName, "OffsetByte") = 0 _
                    And InStr(MyColumn.ColumnName, "OffsetBit") = 0 _
                    And InStr(MyColumn.ColumnName, "CalibrationTypeID") = 0 _
                    Then
                    MyNewRow("Inheritable") = True
                Else
                    MyNewRow("Inheritable") = False
                End If
                MyDataTable.Rows.Add(MyNewRow)
            End If
        Next

        ' Rescans from the start after each deletion and stops only after a full pass deletes
        ' nothing. Deleting a row that was added and never accepted removes it from Rows at once,
        ' which would break the running For Each.
        Dim deletedflag As Boolean
        Do
            deletedflag = False
            For Each RowObj As DataRow In MyDataTable.Rows
                ' Rows left in the Deleted state stay in Rows, and reading their fields throws.
                ' They are skipped here.
                If RowObj.RowState = DataRowState.Deleted Then Continue For
                Dim FOUNDFLAG As Boolean = False
                For Each MyColumn As DataColumn In ActiveDevice.CurrentDevice.DeviceDataSet.Tables(ArrayType).Columns
                    If CStr(RowObj("Name")) = MyColumn.ColumnName Then
                        FOUNDFLAG = True
                        Exit For
                    End If
                Next
                If FOUNDFLAG = False Then
                    RowObj.Delete()
                    deletedflag = True
                    Exit For
                End If
            Next
        Loop While deletedflag = True

        ' A table created above is added to the dataset here. An existing table has already been
        ' updated in place.
        If ControlRegistry.DeviceSettingsDataSet.Tables.Contains(MyDataTable.TableName) = False Then ControlRegistry.DeviceSettingsDataSet.Tables.Add(MyDataTable)
    End Sub

    ''' <summary>
    ''' Same reconciliation for the Channels table, except that settings rows for columns no longer
    ''' present in Channels are kept.
    ''' </summary>
    Public Sub EnsureChannelsFieldSettings()
        Dim MyDataTable As DataTable
        If ControlRegistry.DeviceSettingsDataSet.Tables.Contains("Channels_FieldSettings") Then
            MyDataTable = ControlRegistry.DeviceSettingsDataSet.Tables("Channels_FieldSettings") 'ci sara gia la tabella ma potrebbero mancare campi
        Else 'il database deve essere  creato
            MyDataTable = New DataTable With {.TableName = "Channels_FieldSettings"}
        End If

        If MyDataTable.Columns.Contains("Name") = False Then MyDataTable.Columns.Add(AggiungiCampo("Name", ECTSCLibrary.ColumnType.stringa, Nothing))
        If MyDataTable.Columns.Contains("Inheritable") = False Then MyDataTable.Columns.Add(AggiungiCampo("Inheritable", ECTSCLibrary.ColumnType.BooleanType, Nothing))

        For Each MyColumn As DataColumn In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Columns
            Dim FOUNDFLAG As Boolean = False
            For Each RowObj As DataRow In MyDataTable.Rows
                If CStr(RowObj("Name")) = MyColumn.ColumnName Then
                    FOUNDFLAG = True
                    Exit For
                End If
            Next
            If FOUNDFLAG = False Then
                Dim MyNewRow As DataRow = MyDataTable.NewRow
                MyNewRow("Name") = MyColumn.ColumnName
                ' Any column name containing "Name", "Desc", "Address" or "TabAdr" defaults to not
                ' inheritable. For example, "ChannelName" gives False and "Gain" gives True.
                If InStr(MyColumn.ColumnName, "Name") = 0 And InStr(MyColumn.ColumnName, "Desc") = 0 _
                    And InStr(MyColumn.ColumnName, "Address") = 0 _
                    And InStr(MyColumn.ColumnName, "TabAdr") = 0 _
                    Then
                    MyNewRow("Inheritable") = True
                Else
                    MyNewRow("Inheritable") = False
                End If
                MyDataTable.Rows.Add(MyNewRow)
            End If
        Next

        If ControlRegistry.DeviceSettingsDataSet.Tables.Contains(MyDataTable.TableName) = False Then ControlRegistry.DeviceSettingsDataSet.Tables.Add(MyDataTable)
    End Sub

    ''' <summary>
    ''' Same reconciliation for VirtualChannels, skipped when the device has no such table. As with
    ''' Channels, rows for removed columns are not deleted.
    ''' </summary>
    Public Sub EnsureVirtualChannelsFieldSettings()
        If Not ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("VirtualChannels") Then Exit Sub
        Dim MyDataTable As DataTable
        If ControlRegistry.DeviceSettingsDataSet.Tables.Contains("VirtualChannels_FieldSettings") Then
            MyDataTable = ControlRegistry.DeviceSettingsDataSet.Tables("VirtualChannels_FieldSettings") 'ci sara gia la tabella ma potrebbero mancare campi
        Else 'il database deve essere  creato
            MyDataTable = New DataTable With {.TableName = "VirtualChannels_FieldSettings"}
        End If

        If MyDataTable.Columns.Contains("Name") = False Then MyDataTable.Columns.Add(AggiungiCampo("Name", ECTSCLibrary.ColumnType.stringa, Nothing))
        If MyDataTable.Columns.Contains("Inheritable") = False Then MyDataTable.Columns.Add(AggiungiCampo("Inheritable", ECTSCLibrary.ColumnType.BooleanType, Nothing))

        For Each MyColumn As DataColumn In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels").Columns
            Dim FOUNDFLAG As Boolean = False
            For Each RowObj As DataRow In MyDataTable.Rows
                If CStr(RowObj("Name")) = MyColumn.ColumnName Then
                    FOUNDFLAG = True
                    Exit For
                End If
            Next
            If FOUNDFLAG = False Then
                Dim MyNewRow As DataRow = MyDataTable.NewRow
                MyNewRow("Name") = MyColumn.ColumnName
                ' "ID" and "Formula" are excluded only on an exact match, while "Name" and "Desc"
                ' are excluded as substrings. For example, "FormulaText" defaults to True and
                ' "VarDesc" to False.
                If MyColumn.ColumnName <> "ID" And MyColumn.ColumnName <> "Formula" And InStr(MyColumn.ColumnName, "Name") = 0 And InStr(MyColumn.ColumnName, "Desc") = 0 Then
                    MyNewRow("Inheritable") = True
                Else
                    MyNewRow("Inheritable") = False
                End If
                MyDataTable.Rows.Add(MyNewRow)
            End If
        Next

        If ControlRegistry.DeviceSettingsDataSet.Tables.Contains(MyDataTable.TableName) = False Then ControlRegistry.DeviceSettingsDataSet.Tables.Add(MyDataTable)
    End Sub

    ''' <summary>
    ''' Copies each Inheritable value from the edited table into the stored table ObjectName &amp;
    ''' "_FieldSettings", matching rows by Name. For example, ObjectName "Channels" targets
    ''' Channels_FieldSettings. Only the first matching stored row is updated, and names that are
    ''' not in the stored table are ignored.
    ''' </summary>
    Public Sub SaveInheritableFieldSettings(ByVal MyDatatable As DataTable, ByVal ObjectName As String)
        Dim MyDBDataTable As DataTable = ControlRegistry.DeviceSettingsDataSet.Tables(ObjectName & "_FieldSettings")
        For Each RowObj As DataRow In MyDatatable.Rows
            Dim MyChColName As String = RowObj("Name")
            Dim MyInheritable As Boolean = RowObj("Inheritable")
            For Each MyDBRowObj As DataRow In MyDBDataTable.Rows
                If CStr(MyDBRowObj("Name")) = MyChColName Then
                    If CBool(MyDBRowObj("Inheritable")) <> MyInheritable Then
                        MyDBRowObj("Inheritable") = MyInheritable
                        Dim MyRows() As DataRow = ControlRegistry.DeviceSettingsDataSet.Tables(ObjectName & "_FieldSettings").Select("Name = '" & CStr(MyDBRowObj("Name")) & "'")
                    End If
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds the column name from the prefix and the trimmed Tag, passes the text to
    ''' SaveTextValue, and then reflects the resulting text, font colour and caret request back onto
    ''' the text box. Returns SaveTextValue's result.
    ''' </summary>
    Public Function BindTextBoxValue(ByVal RowObj As DataRow, ByRef TextBoxObj As TextBox, ByVal BPEditorFlag As Boolean, Optional ByVal ColumnNamePrefix As String = "", Optional ByVal CheckMinMax As Boolean = False, Optional ByVal CheckDecimalPlaces As Boolean = False) As Boolean
        Dim StrToFormat As String = ColumnNamePrefix & Trim(TextBoxObj.Tag)
        ' An empty Tag with no prefix returns False by default and leaves the text box unchanged.
        ' For example, prefix "BreakPoint1_" with Tag " Min " gives "BreakPoint1_Min".
        If StrToFormat = "" Then Exit Function
        Dim RealString As String = TextBoxObj.Text
        Dim FontColor As Color = Color.Black
        Dim OldValue As String = TextBoxObj.Text
        Dim RightCursorPos As Boolean = False
        Dim FormatValue As Boolean = SaveTextValue(RowObj, StrToFormat, RealString, BPEditorFlag, FontColor, RightCursorPos, CheckMinMax, CheckDecimalPlaces)
        ' Text is written back only if SaveTextValue changed it, because setting Text resets the
        ' caret. When RightCursorPos is set, the caret is moved to the end of the new text.
        If RealString <> OldValue Then
            TextBoxObj.Text = RealString
            If RightCursorPos = True Then
                TextBoxObj.SelectionStart = Len(RealString)
                TextBoxObj.SelectionLength = 0
            End If
        End If
        TextBoxObj.ForeColor = FontColor
        BindTextBoxValue = FormatValue
    End Function

End Module
End Namespace
