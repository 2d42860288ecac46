' Helper routines for the device editor that work on the active device, the editor descriptor's
' tab pages and the controls held in DeviceEditorControlRegistry.ControlRegistry. One group fills
' item 20 (formula row) and item 95 (increment) of a breakpoint control's bar and checks the IDs
' it writes. A second group decides whether to save the device. When it does save, it raises the
' filling-controls flag and calls the selected tab's Push routine before the database save, then
' the matching Restore or ApplyAndPop routine after it, and finally puts the flag back. The rest
' read grid positions, look up field settings, write a sorted schema listing beside the device
' file, and build or remove the interface, device-information and data-logger tabs.
Imports DorroLio.IxdeLioSharedFunctionsModule
Imports IxneLor.FormAndControlModule
Imports GallaNor.MessageModule
Imports GallaNor.CommonModuleAC
Imports DorroLio.CymeTix
Namespace DeviceCalibration
Partial Module CalibrationImporter
    ''' <summary>
    ''' Chooses the formula source from GetBpAsseCondiviso. When it is True, the edit and select
    ''' buttons are disabled and the ID comes from the single shared row's BreakPoint1_FormulaID.
    ''' Otherwise the buttons are enabled and the ID comes from the control's own FormulaID. A
    ''' non-empty ID is checked with VerificaCorrettezzaFormulas. Any exception is only printed by
    ''' SuperDebugPrintError, so a failure part way leaves item 20 partly updated.
    ''' </summary>
    Public Sub UpdateBreakpointFormulaState(ByVal e As IxdeLio.BpControl)
        Try
            If (e.GetBpAsseCondiviso = True) Then
                Dim f As New ValnoTix.EditSelectScalingAndFormulaRowControl
                ' ChangeItem on item 20 is called with the new row control once before and once
                ' after its buttons are toggled. Only the control argument is given; the rest are
                ' Nothing or Double.NaN.
                e.BpBar.ChangeItem(20, f, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                f.EditScalingOrFormula.Enabled = False
                f.SelectScaling.Enabled = False
                e.BpBar.ChangeItem(20, f, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ' Only exactly one shared row yields a formula ID. Zero or several rows write ""
                ' instead. If righessecondiviso is Nothing, reading Length throws and the Catch
                ' below handles it.
                If (e.righessecondiviso.Length = 1) Then
                    Dim l As String
                    ' CStr of a DBNull field throws InvalidCastException, which also ends in the
                    ' Catch.
                    l = CStr(e.righessecondiviso(0)("BreakPoint1_FormulaID")).Trim
                    ' A blank or whitespace-only ID is neither written nor verified. For example,
                    ' " " trims to "" and skips both calls.
                    If (l <> "") Then
                        e.BpBar.ChangeItem(20, Nothing, l, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                        e.VerificaCorrettezzaFormulas(l)
                    End If
                Else
                    e.BpBar.ChangeItem(20, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                End If
            Else
                Dim f As New ValnoTix.EditSelectScalingAndFormulaRowControl
                e.BpBar.ChangeItem(20, f, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                f.EditScalingOrFormula.Enabled = True
                f.SelectScaling.Enabled = True
                e.BpBar.ChangeItem(20, f, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                Dim l As String
                ' CStr here can throw for a DBNull value, just as in the shared branch; the Catch
                ' prints it.
                l = CStr(e.GetItemValue("FormulaID")).Trim
                If (l <> "") Then
                    ' Unlike the shared branch, which passes Nothing with the ID, this call passes
                    ' the row control f together with the ID.
                    e.BpBar.ChangeItem(20, f, l, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    e.VerificaCorrettezzaFormulas(l)
                End If
            End If
        Catch exc As Exception
            SuperDebugPrintError(exc.Message)

        End Try
    End Sub
    ''' <summary>
    ''' Copies the trimmed IncrementID into item 95 and reruns the increment check. There is no Try
    ''' here, so errors reach the caller, and an empty ID is still written.
    ''' </summary>
    Public Sub ApplyIncrementId(ByVal e As IxdeLio.BpControl)
        Dim l As String
        l = CStr(e.GetItemValue("IncrementID")).Trim
        e.BpBar.ChangeItem(95, Nothing, l, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        e.VerificaCorrettezzaIncrements()
    End Sub
    ''' <summary>
    ''' Each panel is resized only when its *_Sfondo control is visible. The four checks are
    ''' independent, so any number of panels, from none to all, may be recalculated.
    ''' </summary>
    Public Sub RecalculateCalibrationSizes()
        If (DeviceEditorHost.EditorStartup.CurrentDescriptor.Curves_Sfondo.Visible) Then
            DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().RicalcolaSize()
        End If
        If (DeviceEditorHost.EditorStartup.CurrentDescriptor.SharedAxes_Sfondo.Visible) Then
            DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().RicalcolaSize()
        End If
        If (DeviceEditorHost.EditorStartup.CurrentDescriptor.Maps_Sfondo.Visible) Then
            DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().RicalcolaSize()
        End If
        If (DeviceEditorHost.EditorStartup.CurrentDescriptor.Cuboids_Sfondo.Visible) Then
            DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().RicalcolaSize()
        End If
    End Sub
    ''' <summary>
    ''' For a device that GetDevice_IsEncrypted reports in l, this returns Ok at once, with no
    ''' prompt and no save. Otherwise it asks Yes/No/Cancel and saves only on Yes. It returns the
    ''' user's answer, so the caller can tell No from Cancel.
    ''' </summary>
    Public Function SaveDevicesOnXmlAndOrDataBaseAndSave() As MsgBoxResult
        Dim l As Boolean
        l = False
        Dim cp As Boolean
        cp = False
        IxdeLio.Generico.SharedVars.JalvaNoObj.GetDevice_IsEncrypted(DeviceContext.ActiveDevice.CurrentDevice.IndiceDevice, l, cp)

        If (l = True) Then
            Return MsgBoxResult.Ok
        End If
        Dim idiom As String()
        ReDim idiom(0)
        idiom(0) = ""
        Dim ris As MsgBoxResult
        ris = Filtered_Gestione_MsgBox(IxdeLio.Generico.SharedVars.CurrentForm, IxdeLio.Generico.SharedVars.extern_DialogIsActive, IxdeLio.Generico.SharedVars.ApplicationMenu, IxdeLio.Generico.SharedVars.CommonMenu, IxdeLio.Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNoCancel, IxdeLio.EditorMessages.VuoiSalvareLeModifiche_YesNoCancel, idiom)
        ' Logs the answer and the tick count in seconds. For example, a TickCount of 123456 logs "
        ' 123.456"; Str puts a leading space before positive numbers.
        SendDebugMessage(IxdeLio.MelriRen.DebugMessageInfo, "SAVE? " & ris & " " & Str(My.Computer.Clock.TickCount / 1000))
        If (ris = MsgBoxResult.Yes) Then
            SaveDeviceDatabase()
        End If
        Return ris
    End Function
    ''' <summary>
    ''' Steps run in this order: raise the filling flag and remember the old value, validate the ELF
    ''' for ELF-oriented devices, push the selected tab's grid state, save, update the change flag,
    ''' restore the grid state, and restore the flag. There is no Try/Finally, so an exception in
    ''' any step leaves the flag raised and skips the restore.
    ''' </summary>
    Public Sub SaveDeviceDatabase()
        Dim l As Boolean
        l = ExchangeFillingControlsFlag(True)
        ' For ELF-oriented devices, GetDevicePropertiesMACRO and ValidateActiveElf both run before
        ' the grid state is pushed and the save begins.
        If (DeviceContext.ActiveDevice.CurrentDevice.ElfOriented = True) Then
            DeviceContext.ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()
            Dim m As Boolean
            m = False
            ElfSymbolValidation.ElfValidationWorkflow.ValidateActiveElf(False, "", m)
        End If
        BindSelectedTabData()
        DeviceContext.ActiveDevice.CurrentDevice.SimpleDeviceDatabaseSave(False, IxdeLio.Generico.SharedVars.extern_TraslationsAreCollapsed)
        UpdateChangeFlagAndRefresh()
        ResetSelectedTabGrids()
        ExchangeFillingControlsFlag(l)
    End Sub
    ''' <summary>
    ''' Looks in the table "&lt;cso&gt;_FieldSettings" and returns Inheritable from the first row
    ''' whose Name equals LNom. For example, cso "Channels" reads "Channels_FieldSettings". If no
    ''' row matches, ris keeps its default False. If the table is missing, s is Nothing and s.Rows
    ''' throws.
    ''' </summary>
    Public Function GetFieldInheritable(ByVal cso As String, ByVal LNom As String) As Boolean
        Dim ris As Boolean
        Dim s As DataTable
        s = DeviceEditorControlRegistry.ControlRegistry.FieldSettingsDataSet.Tables(cso + "_" + "FieldSettings")
        For Each row As DataRow In s.Rows
            If (CStr(row("Name")) = LNom) Then
                ris = CBool(row("Inheritable"))
                Exit For
            End If
        Next

        Return ris
    End Function

    ''' <summary>
    ''' Returns -1 when the grid or its CurrentRow is Nothing, otherwise CurrentRow.Index.
    ''' </summary>
    Public Function GetCurrentRowIndex(ByVal dg As DataGridView) As Integer

        Dim din As Integer
        din = -1
        If (dg Is Nothing = True) Then
            Return din
        Else
            If (dg.CurrentRow Is Nothing = True) Then
                Return din
            Else
                din = dg.CurrentRow.Index
            End If
        End If
        Return din
    End Function
    ''' <summary>
    ''' Prefers ActiveCell.RowIndex, then falls back to ActiveRow.Index, and returns -1 when the
    ''' grid is Nothing or neither is set. An active cell on row 3 gives 3 whatever ActiveRow holds.
    ''' </summary>
    Public Function GetActiveRowIndex(ByVal dg As DevComponents.DotNetBar.SuperGrid.SuperGridControl) As Integer

        Dim din As Integer
        din = -1
        If (dg Is Nothing) Then
            Return din
        Else
            If (dg.ActiveCell Is Nothing) Then
                If (dg.ActiveRow Is Nothing) Then
                    Return din
                Else
                    din = dg.ActiveRow.Index
                End If
            Else
                din = dg.ActiveCell.RowIndex
            End If
        End If
        Return din
    End Function
    ''' <summary>
    ''' Writes Schema.txt to the location GetPath returns for the device's full path. Tables are
    ''' listed in name order, and each is followed by its columns in name order as "Name ; Type" and
    ''' then four blank lines. OpenMode.Output replaces any existing file. FileClose is not in a
    ''' Finally, so an exception leaves file number fn open.
    ''' </summary>
    Public Sub ExportSchemaToFile()
        Dim path As String
        Dim SchemaPath As String
        path = IxdeLio.Generico.SharedVars.JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(DeviceContext.ActiveDevice.CurrentDevice.IndiceDevice)
        SchemaPath = LandaVik.FileModule.GetPath(path) & "\Schema.txt"

        Dim fn As Integer
        fn = FreeFile()

        ' Apre il file.
        FileOpen(fn, SchemaPath, OpenMode.Output, OpenAccess.Write)
        Dim AllTables As List(Of String)
        AllTables = New List(Of String)
        For Each t As DataTable In DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables
            AllTables.Add(t.TableName)
        Next
        ' Sorting the names makes the listing independent of the order of tables in the dataset.
        ' List.Sort with no comparer uses the default culture-aware string comparison.
        AllTables.Sort()
        Dim i As Integer
        For i = 0 To AllTables.Count - 1
            Print(fn, DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(AllTables(i)).TableName + vbCrLf & vbCrLf)
            Dim AllTablesColumns As List(Of String)
            AllTablesColumns = New List(Of String)
            For Each c As DataColumn In DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(AllTables(i)).Columns
                AllTablesColumns.Add(c.ColumnName)
            Next
            AllTablesColumns.Sort()
            Dim j As Integer
            For j = 0 To AllTablesColumns.Count - 1
                Dim t As DataColumn
                t = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(AllTables(i)).Columns(AllTablesColumns(j))
                ' Replace removes every "System." in the type name, so System.Int32 prints as
                ' "Int32" and System.Byte[] prints as "Byte[]".
                Print(fn, t.ColumnName + " ; " + t.DataType.ToString().Replace("System.", "") + vbCrLf)
            Next
            Print(fn, vbCrLf & vbCrLf & vbCrLf & vbCrLf)
        Next
        ' chiude il file.
        FileClose(fn)
    End Sub

    ''' <summary>
    ''' Picks a grid from the main tab's name, and for calibrations from the nested tab's name. It
    ''' calls PushSuperGridState for SuperGridControl grids and PushGridState for DataGridView
    ''' grids. A tab name that is not listed does nothing.
    ''' </summary>
    Public Sub BindSelectedTabData()
        Dim iop As String
        iop = DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.SelectedTab.Name
        Select Case iop
            Case "TabPageChannels"
            PushSuperGridState(DeviceEditorControlRegistry.ControlRegistry.GetChannels().CHANNELS_ALL)
            Case "TabPageVirtualChannels"
            PushSuperGridState(DeviceEditorControlRegistry.ControlRegistry.GetVirtualChannels().VIRTUALCHANNELS_ALL)
            Case "TabPageGroups"
            PushGridState(DeviceEditorControlRegistry.ControlRegistry.GetGroups().GROUP_DATAGRID)
            Case "TabPageCalibrations"
            Dim CalibrationIndex As String
            CalibrationIndex = DeviceEditorHost.EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab.Name
            Select Case CalibrationIndex
                Case "TabPageCalibrationLimits"
                PushGridState(DeviceEditorControlRegistry.ControlRegistry.GetLimits().LIMITS_ALL)
                Case "TabPageCalibrationValues"
                PushSuperGridState(DeviceEditorControlRegistry.ControlRegistry.GetValues().VALUES_ALL)
                Case "TabPageCalibrationCurves"
                PushSuperGridState(DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ARRAY_ALL)
                Case "TabPageCalibrationSharedAxes"
                PushSuperGridState(DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().ARRAY_ALL)
                Case "TabPageCalibrationMaps"
                PushSuperGridState(DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ARRAY_ALL)
                Case "TabPageCalibrationCuboids"
                PushSuperGridState(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ARRAY_ALL)
            End Select
        End Select
    End Sub
    ''' <summary>
    ''' Mirrors BindSelectedTabData tab by tab, using RestoreSuperGridState or ApplyAndPopGridState.
    ''' It reads the selected tabs again instead of remembering them, so the pairing in
    ''' SaveDeviceDatabase holds only while the selection stays the same during the save.
    ''' </summary>
    Public Sub ResetSelectedTabGrids()
        Dim iop As String
        iop = DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.SelectedTab.Name
        Select Case iop
            Case "TabPageChannels"
            RestoreSuperGridState(DeviceEditorControlRegistry.ControlRegistry.GetChannels().CHANNELS_ALL)
            Case "TabPageVirtualChannels"
            RestoreSuperGridState(DeviceEditorControlRegistry.ControlRegistry.GetVirtualChannels().VIRTUALCHANNELS_ALL)
            Case "TabPageGroups"
            Dim s As DataGridView
            s = DeviceEditorControlRegistry.ControlRegistry.GetGroups().GROUP_DATAGRID
            ApplyAndPopGridState(s)
            Case "TabPageCalibrations"
            Dim CalibrationIndex As String
            CalibrationIndex = DeviceEditorHost.EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab.Name
            Select Case CalibrationIndex
                Case "TabPageCalibrationLimits"
                ApplyAndPopGridState(DeviceEditorControlRegistry.ControlRegistry.GetLimits().LIMITS_ALL)
                Case "TabPageCalibrationValues"
                RestoreSuperGridState(DeviceEditorControlRegistry.ControlRegistry.GetValues().VALUES_ALL)
                Case "TabPageCalibrationCurves"
                RestoreSuperGridState(DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ARRAY_ALL)
                Case "TabPageCalibrationSharedAxes"
                RestoreSuperGridState(DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().ARRAY_ALL)
                Case "TabPageCalibrationMaps"
                RestoreSuperGridState(DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ARRAY_ALL)
                Case "TabPageCalibrationCuboids"
                RestoreSuperGridState(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ARRAY_ALL)
            End Select
        End Select

    End Sub

    ''' <summary>
    ''' Returns the Position of the channels navigator's BindingSource. BindingSource reports -1
    ''' when its list is empty.
    ''' </summary>
    Public Function GetCurrentChannelIndex() As Integer
        Return DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Position
    End Function
    ''' <summary>
    ''' Same as GetCurrentChannelIndex, but for the virtual-channels navigator.
    ''' </summary>
    Public Function GetCurrentPosition() As Integer
        Return DeviceEditorControlRegistry.ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator.BindingSource.Position
    End Function


    ''' <summary>
    ''' Each call builds a new tab page and a new InterfaceControl and replaces the descriptor and
    ''' registry references. A page added by an earlier call stays in MainTabs. The four colours
    ''' come from the first TabCan row through GetNETColorFromInt, so TabCan must have at least one
    ''' row, or Rows(0) throws.
    ''' </summary>
    Public Sub AddInterfaceTab()
        DeviceEditorHost.EditorStartup.CurrentDescriptor.InterfaceTabPage = New System.Windows.Forms.TabPage
        DeviceEditorHost.EditorStartup.CurrentDescriptor.InterfaceTabPage.BackColor = Color.White
        DeviceEditorHost.EditorStartup.CurrentDescriptor.InterfaceTabPage.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "TAB_INTERFACE", Nothing)
        DeviceEditorControlRegistry.ControlRegistry.SetInterface(New IxdeLio.InterfaceControl With {.Dock = DockStyle.Fill})
        DeviceEditorControlRegistry.ControlRegistry.GetInterface().nametxt.ForeColor = GetNETColorFromInt(CInt(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreTestoMisure")))
        DeviceEditorControlRegistry.ControlRegistry.GetInterface().nametxt.BackColor = GetNETColorFromInt(CInt(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreSfondoMisure")))
        DeviceEditorControlRegistry.ControlRegistry.GetInterface().valuetxt.ForeColor = GetNETColorFromInt(CInt(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreTestoValori")))
        DeviceEditorControlRegistry.ControlRegistry.GetInterface().valuetxt.BackColor = GetNETColorFromInt(CInt(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0).Item("ColoreSfondoValori")))
        DeviceEditorHost.EditorStartup.CurrentDescriptor.InterfaceTabPage.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetInterface())
        DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.TabPages.Add(DeviceEditorHost.EditorStartup.CurrentDescriptor.InterfaceTabPage)
    End Sub
    ''' <summary>
    ''' The report text is the first DeviceInformation row's ReportStructure. It stays "" when that
    ''' column is missing or the table has no rows; a DBNull value makes CStr throw.
    ''' </summary>
    Public Sub AddDeviceInfoTab()
        Dim rep As String
        rep = ""
        With DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("DeviceInformation")
            If (.Columns.Contains("ReportStructure")) Then
                If (.Rows.Count > 0) Then
                    rep = CStr(.Rows(0).Item("ReportStructure"))
                End If
            End If
        End With


        DeviceEditorHost.EditorStartup.CurrentDescriptor.DeviceInfoTabPage = New System.Windows.Forms.TabPage
        DeviceEditorHost.EditorStartup.CurrentDescriptor.DeviceInfoTabPage.BackColor = Color.White
        DeviceEditorHost.EditorStartup.CurrentDescriptor.DeviceInfoTabPage.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "TAB_DEFICEINFOFORDISPLAY", Nothing)
        ' As with the interface tab, a new InfoControl replaces the registry entry and the report
        ' box is made multiline before its text is set.
        DeviceEditorControlRegistry.ControlRegistry.SetInfo(New IxdeLio.InfoControl With {.Dock = DockStyle.Fill})
        DeviceEditorControlRegistry.ControlRegistry.GetInfo().Report.Multiline = True
        DeviceEditorControlRegistry.ControlRegistry.GetInfo().Report.Text = rep
        DeviceEditorHost.EditorStartup.CurrentDescriptor.DeviceInfoTabPage.Controls.Add(DeviceEditorControlRegistry.ControlRegistry.GetInfo())
        DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.TabPages.Add(DeviceEditorHost.EditorStartup.CurrentDescriptor.DeviceInfoTabPage)
    End Sub
    ''' <summary>
    ''' When TabDatalogger exists and has rows, this builds a disabled DataLoggerControl, fills it
    ''' with the filling flag raised, adds it on a new tab and then enables it. When the table is
    ''' missing or empty, any page already stored in DataLoggerTabPage is removed from MainTabs, and
    ''' the reference itself stays set.
    ''' </summary>
    Public Sub RefreshMemoryTabs()
        If (DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("TabDatalogger")) Then
            If (DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDatalogger").Rows.Count > 0) Then
                Dim s As IxdeLio.DataLoggerControl
                s = New IxdeLio.DataLoggerControl
                s.Dock = DockStyle.Fill
                s.Enabled = False
                Dim previousFlag As Boolean
                ' The previous flag value is kept so it can be put back after the tab is added; an
                ' exception in FillDataLoggerFields would leave the flag raised.
                previousFlag = ExchangeFillingControlsFlag(True)
                FillDataLoggerFields(s)
                DeviceEditorHost.EditorStartup.CurrentDescriptor.DataLoggerTabPage = New System.Windows.Forms.TabPage
                DeviceEditorHost.EditorStartup.CurrentDescriptor.DataLoggerTabPage.BackColor = Color.White
                DeviceEditorHost.EditorStartup.CurrentDescriptor.DataLoggerTabPage.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "TAB_DATALOGGER", Nothing)
                DeviceEditorHost.EditorStartup.CurrentDescriptor.DataLoggerTabPage.Controls.Add(s)
                DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.TabPages.Add(DeviceEditorHost.EditorStartup.CurrentDescriptor.DataLoggerTabPage)
                ExchangeFillingControlsFlag(previousFlag)

                s.Enabled = True
            Else
                If (DeviceEditorHost.EditorStartup.CurrentDescriptor.DataLoggerTabPage IsNot Nothing) Then
                    DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.TabPages.Remove(DeviceEditorHost.EditorStartup.CurrentDescriptor.DataLoggerTabPage)
                End If

            End If
        Else
            If (DeviceEditorHost.EditorStartup.CurrentDescriptor.DataLoggerTabPage IsNot Nothing) Then
                DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.TabPages.Remove(DeviceEditorHost.EditorStartup.CurrentDescriptor.DataLoggerTabPage)
            End If

        End If
    End Sub
End Module
End Namespace
