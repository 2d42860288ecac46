' Resets, rebuilds and navigates the calibration editor views of the active device, and gathers
' calibration rows and menu field entries from the device's DataSet. ResetCalibrationViews
' disposes every registered calibration control, clears the background panels and detaches the
' side tab pages. InitializeCalibration then rebuilds layout, navigators, bindings, grids and tabs
' in a fixed order, advancing InitStep at each stage. SelectLastRecord moves one view's navigator
' to its final record and reloads that record into the view. FindCalibrationRows searches the
' Calibration tables by factory name and calibration type, and RegisterMenuFields adds a menu
' field row per column of a fixed set of tables. Shared state comes from
' ActiveDevice.CurrentDevice, ControlRegistry and EditorStartup.CurrentDescriptor, plus InitStep
' and IsDeviceOpen.
Imports DeviceContext
Imports DeviceEditorHost
Imports ControlRegistry = DeviceEditorControlRegistry.ControlRegistry

Namespace DeviceCalibration
Partial Friend Module CalibrationImporter

#Region "Funzioni generiche"


    ''' <summary>
    ''' Moves the navigator of the view matching the table name to its last record, then asks that
    ''' view to reload the current record so its editors show it. The row-count guard keeps an empty
    ''' table from being navigated; with 5 items in the binding list the position becomes 4.
    ''' </summary>
    Public Sub SelectLastRecord(ByVal NomeTabella As String)
        ' Any table name not listed falls to Case Else and nothing happens.
        Select Case NomeTabella
            Case "CalibrationValues"
                With ActiveDevice.CurrentDevice.DeviceDataSet.Tables(NomeTabella)
                    If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Rows.Count > 0 Then
                        ControlRegistry.GetValues().Values_Navigator.BindingSource.Position = ControlRegistry.GetValues().Values_Navigator.BindingSource.List.Count - 1
                        ControlRegistry.GetValues().LoadDataOfCurrentCalibrationValueRecord()
                    End If
                End With
            ' Curves, shared axes, maps and cuboids all use their Main control's MyNavigator and
            ' LoadDataOfCurrentCalibrationArrayRecord, unlike values, which use Values_Navigator
            ' and LoadDataOfCurrentCalibrationValueRecord.
            Case "CalibrationCurves"
                With ActiveDevice.CurrentDevice.DeviceDataSet.Tables(NomeTabella)
                    If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCurves").Rows.Count > 0 Then
                        ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Position = ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.List.Count - 1
                        ControlRegistry.GetCurvesMain().LoadDataOfCurrentCalibrationArrayRecord()
                    End If
                End With
            Case "CalibrationSharedAxes"
                With ActiveDevice.CurrentDevice.DeviceDataSet.Tables(NomeTabella)
                    If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationSharedAxes").Rows.Count > 0 Then
                        ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Position = ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.List.Count - 1
                        ControlRegistry.GetSharedAxesMain().LoadDataOfCurrentCalibrationArrayRecord()
                    End If
                End With
            Case "CalibrationMaps"
                With ActiveDevice.CurrentDevice.DeviceDataSet.Tables(NomeTabella)
                    If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationMaps").Rows.Count > 0 Then
                        ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Position = ControlRegistry.GetMapsMain().MyNavigator.BindingSource.List.Count - 1
                        ControlRegistry.GetMapsMain().LoadDataOfCurrentCalibrationArrayRecord()
                    End If
                End With
            Case "CalibrationCuboids"
                With ActiveDevice.CurrentDevice.DeviceDataSet.Tables(NomeTabella)
                    If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCuboids").Rows.Count > 0 Then
                        ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Position = ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.List.Count - 1
                        ControlRegistry.GetCuboidsMain().LoadDataOfCurrentCalibrationArrayRecord()
                    End If
                End With
            Case Else
        End Select
    End Sub


#End Region


    ''' <summary>
    ''' Collects, from every table whose name starts with "Calibration" and that has both
    ''' FactoryName and CalibrationTypeID columns, the rows matching the given factory and
    ''' calibration type. Matches from all tables are concatenated in table order into one array; if
    ''' nothing matches, the array stays empty.
    ''' </summary>
    Public Function FindCalibrationRows(ByVal pNomeAzienda As String, ByVal pTipoCalibrazione As String) As DataRow()
        Dim drResArray() As DataRow = {}
        For Each dtApp As DataTable In ActiveDevice.CurrentDevice.DeviceDataSet.Tables
            If dtApp.TableName.StartsWith("Calibration") Then
                If dtApp.Columns.Contains("FactoryName") And dtApp.Columns.Contains("CalibrationTypeID") Then
                    ' Single quotes in both arguments are doubled so each value stays one string
                    ' literal inside the filter expression; for example ab'c becomes ab''c.
                    Dim pResult() As DataRow = dtApp.Select("FactoryName = '" & Replace(pNomeAzienda, "'", "''") & "' AND CalibrationTypeID = '" & Replace(pTipoCalibrazione, "'", "''") & "'")
                    If pResult.Length > 0 Then
                        ' Grows the array by exactly the number of new matches: with 3 rows
                        ' already held and 2 new ones, the length becomes 3 + 2 - 1 + 1 = 5.
                        Array.Resize(drResArray, drResArray.Length + pResult.Length - 1 + 1)
                        ' Copies the new matches into the freshly added tail; with length 5 and 2
                        ' matches they start at index 3.
                        pResult.CopyTo(drResArray, drResArray.Length - pResult.Length)
                    End If
                End If
            End If
        Next

        ' The gathered rows are passed, with the factory name, the FactoryName column and the
        ' device's ElfOriented flag, to RiduciRigheInBaseACase2 before the array is returned.
        GallaNor.CommonModuleAC.RiduciRigheInBaseACase2(drResArray, "FactoryName", pNomeAzienda, False, ActiveDevice.CurrentDevice.ElfOriented)
        Return drResArray
    End Function


    ''' <summary>
    ''' Tears down the calibration editor so it can be rebuilt, for example by
    ''' InitializeCalibration. The init, scaling, group and increment flags are reset first. Each
    ''' registered control is then disposed only if the registry returns one.
    ''' </summary>
    Sub ResetCalibrationViews()

        ResetInitFlags()

        ResetScalingsBound()

        ResetGroupsBound()

        ResetIncrementsBound()


        ' For every array view, the Bp and Var controls are disposed before the Main control of
        ' the same kind, and Navigator_inizializzato is cleared on each one before disposal.
        If ControlRegistry.GetCuboidsBp1() IsNot Nothing Then
            ControlRegistry.GetCuboidsBp1().Navigator_inizializzato = False
            ControlRegistry.GetCuboidsBp1().Dispose()
        End If

        If ControlRegistry.GetCuboidsBp2() IsNot Nothing Then
            ControlRegistry.GetCuboidsBp2().Navigator_inizializzato = False
            ControlRegistry.GetCuboidsBp2().Dispose()
        End If

        If ControlRegistry.GetCuboidsBp3() IsNot Nothing Then
            ControlRegistry.GetCuboidsBp3().Navigator_inizializzato = False
            ControlRegistry.GetCuboidsBp3().Dispose()
        End If

        If ControlRegistry.GetCuboidsVar() IsNot Nothing Then
            ControlRegistry.GetCuboidsVar().Navigator_inizializzato = False
            ControlRegistry.GetCuboidsVar().Dispose()
        End If

        If ControlRegistry.GetCuboidsMain() IsNot Nothing Then
            ControlRegistry.GetCuboidsMain().Navigator_inizializzato = False
            ControlRegistry.GetCuboidsMain().Dispose()
        End If

        If ControlRegistry.GetMapsBp1() IsNot Nothing Then
            ControlRegistry.GetMapsBp1().Navigator_inizializzato = False
            ControlRegistry.GetMapsBp1().Dispose()
        End If

        If ControlRegistry.GetMapsBp2() IsNot Nothing Then
            ControlRegistry.GetMapsBp2().Navigator_inizializzato = False
            ControlRegistry.GetMapsBp2().Dispose()
        End If

        If ControlRegistry.GetMapsVar() IsNot Nothing Then
            ControlRegistry.GetMapsVar().Navigator_inizializzato = False
            ControlRegistry.GetMapsVar().Dispose()
        End If

        If ControlRegistry.GetMapsMain() IsNot Nothing Then
            ControlRegistry.GetMapsMain().Navigator_inizializzato = False
            ControlRegistry.GetMapsMain().Dispose()
        End If

        If ControlRegistry.GetCurvesBp1() IsNot Nothing Then
            ControlRegistry.GetCurvesBp1().Navigator_inizializzato = False
            ControlRegistry.GetCurvesBp1().Dispose()
        End If

        If ControlRegistry.GetCurvesVar() IsNot Nothing Then
            ControlRegistry.GetCurvesVar().Navigator_inizializzato = False
            ControlRegistry.GetCurvesVar().Dispose()
        End If

        If ControlRegistry.GetCurvesMain() IsNot Nothing Then
            ControlRegistry.GetCurvesMain().Navigator_inizializzato = False
            ControlRegistry.GetCurvesMain().Dispose()
        End If

        If ControlRegistry.GetSharedAxesBp1() IsNot Nothing Then
            ControlRegistry.GetSharedAxesBp1().Navigator_inizializzato = False
            ControlRegistry.GetSharedAxesBp1().Dispose()
        End If

        If ControlRegistry.GetSharedAxesMain() IsNot Nothing Then
            ControlRegistry.GetSharedAxesMain().Navigator_inizializzato = False
            ControlRegistry.GetSharedAxesMain().Dispose()
        End If

        ' Channels, types, scalings, increments, formulas, groups, limits, values, memory, info
        ' and interface controls have no navigator flag to clear and are simply disposed.
        If ControlRegistry.GetChannels() IsNot Nothing Then
            ControlRegistry.GetChannels().Dispose()
        End If

        If ControlRegistry.GetTypes() IsNot Nothing Then
            ControlRegistry.GetTypes().Dispose()
        End If

        If ControlRegistry.GetScalings() IsNot Nothing Then
            ControlRegistry.GetScalings().Dispose()
        End If

        If ControlRegistry.GetIncrements() IsNot Nothing Then
            ControlRegistry.GetIncrements().Dispose()
        End If
        If ControlRegistry.GetFormulas() IsNot Nothing Then
            ControlRegistry.GetFormulas().Dispose()
        End If
        If ControlRegistry.GetGroups() IsNot Nothing Then
            ' Mono's navigator keeps its source's events once disposed: a new group would run this control's handlers.
            ControlRegistry.GetGroups().GroupsNavigator.BindingSource = Nothing
            ControlRegistry.GetGroups().Dispose()
        End If

        If ControlRegistry.GetLimits() IsNot Nothing Then
            ControlRegistry.GetLimits().Dispose()
        End If

        If ControlRegistry.GetValues() IsNot Nothing Then
            ControlRegistry.GetValues().Dispose()
        End If

        If ControlRegistry.GetMemory() IsNot Nothing Then
            ControlRegistry.GetMemory().Dispose()
        End If

        If ControlRegistry.GetInfo() IsNot Nothing Then
            ControlRegistry.GetInfo().Dispose()
        End If

        If ControlRegistry.GetInterface() IsNot Nothing Then
            ControlRegistry.GetInterface().Dispose()
        End If

#Region "Pulizia pannelli"

        ' Removes the disposed views' leftovers from the background panels so the next build
        ' starts from empty containers.
        EditorStartup.CurrentDescriptor.Cuboids_Sfondo.Controls.Clear()
        EditorStartup.CurrentDescriptor.Maps_Sfondo.Controls.Clear()
        EditorStartup.CurrentDescriptor.Curves_Sfondo.Controls.Clear()
        EditorStartup.CurrentDescriptor.SharedAxes_Sfondo.Controls.Clear()
        EditorStartup.CurrentDescriptor.Values_Sfondo.Controls.Clear()
        EditorStartup.CurrentDescriptor.Limits_Sfondo.Controls.Clear()
        EditorStartup.CurrentDescriptor.Types_Sfondo.Controls.Clear()
        EditorStartup.CurrentDescriptor.Channels_Sfondo.Controls.Clear()

#End Region


#Region "Rilascio sotteschede laterali"

        ' Each side page is removed only when it exists and is still among MainTabs' pages, so
        ' pages already detached are skipped.
        If EditorStartup.CurrentDescriptor.DataLoggerPage IsNot Nothing Then
            If EditorStartup.CurrentDescriptor.MainTabs.TabPages.Contains(EditorStartup.CurrentDescriptor.DataLoggerPage) Then
                EditorStartup.CurrentDescriptor.MainTabs.TabPages.Remove(EditorStartup.CurrentDescriptor.DataLoggerPage)
            End If
        End If
        If EditorStartup.CurrentDescriptor.OscilloscopePage IsNot Nothing Then
            If EditorStartup.CurrentDescriptor.MainTabs.TabPages.Contains(EditorStartup.CurrentDescriptor.OscilloscopePage) Then
                EditorStartup.CurrentDescriptor.MainTabs.TabPages.Remove(EditorStartup.CurrentDescriptor.OscilloscopePage)
            End If
        End If
        If EditorStartup.CurrentDescriptor.MemoryDownloadPage IsNot Nothing Then
            If EditorStartup.CurrentDescriptor.MainTabs.TabPages.Contains(EditorStartup.CurrentDescriptor.MemoryDownloadPage) Then
                EditorStartup.CurrentDescriptor.MainTabs.TabPages.Remove(EditorStartup.CurrentDescriptor.MemoryDownloadPage)
            End If
        End If
        If EditorStartup.CurrentDescriptor.InterfacePage IsNot Nothing Then
            If EditorStartup.CurrentDescriptor.MainTabs.TabPages.Contains(EditorStartup.CurrentDescriptor.InterfacePage) Then
                EditorStartup.CurrentDescriptor.MainTabs.TabPages.Remove(EditorStartup.CurrentDescriptor.InterfacePage)
            End If
        End If
        If EditorStartup.CurrentDescriptor.DeviceInfoPage IsNot Nothing Then
            If EditorStartup.CurrentDescriptor.MainTabs.TabPages.Contains(EditorStartup.CurrentDescriptor.DeviceInfoPage) Then
                EditorStartup.CurrentDescriptor.MainTabs.TabPages.Remove(EditorStartup.CurrentDescriptor.DeviceInfoPage)
            End If
        End If


#End Region

    End Sub


    ''' <summary>
    ''' Rebuilds the calibration editor for the current device in a fixed order. InitStep is
    ''' advanced before each stage, so its value shows which stage was reached; a full run adds 14.
    ''' Layout is built first, then navigators are refreshed, then scalings, increments and groups
    ''' are refreshed before they are bound.
    ''' </summary>
    Sub InitializeCalibration()

        InitStep += 1
        BuildEditorLayout()

        InitStep += 1

        RefreshAllNavigators()

        InitStep += 1

        RefreshScalings()

        RefreshIncrements()

        RefreshGroups()

        InitStep += 1

        BindScalings()
        BindIncrements()
        BindGroups()

        InitStep += 1

        ' The channels control is used without a null check, so the layout built above must have
        ' created it.
        FillAvailableGroupsGrid(ControlRegistry.GetChannels().CHANNELS_AvailableGroups)

        InitStep += 1

        ' The virtual channels grid is filled only when the device dataset has a VirtualChannels
        ' table.
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("VirtualChannels") Then
            FillAvailableGroupsGrid(ControlRegistry.GetVirtualChannels().VIRTUALCHANNELS_AvailableGroups)
        End If

        InitStep += 1

        LoadTypeListsAndGroups()

        InitStep += 1

        LoadCalibrationLists()

        InitStep += 1

        ' IsDeviceOpen is set only when a limits control exists; otherwise its value is left as it
        ' was.
        If ControlRegistry.GetLimits() IsNot Nothing Then IsDeviceOpen = True

        InitStep += 1

        AddMemoryMapTab()

        InitStep += 1

        ' Runs after AddMemoryMapTab and uses the memory control without a null check.
        ControlRegistry.GetMemory().VerificheInizialiAIndirizzi()

        InitStep += 1

        RefreshMemoryTabs()

        RefreshOscilloscopeTab()
        ' The device's ElfOriented flag decides how the formulas and shared axes tabs are set up.
        SetFormulasTab(ActiveDevice.CurrentDevice.ElfOriented)
        SetSharedAxesTab(ActiveDevice.CurrentDevice.ElfOriented)

        InitStep += 1

        ShowMemoryDownloadTab()

        AddInterfaceTab()

        InitStep += 1

    End Sub

    ''' <summary>
    ''' Makes sure the application menu's Fields table has one row for every column of a fixed list
    ''' of device tables, and saves the menu only when at least one row was added. Nothing happens
    ''' if the menu has no Fields table.
    ''' </summary>
    Public Sub RegisterMenuFields()
        Dim doApplicationMenu As Boolean = False

        If IxdeLio.Generico.SharedVars.ApplicationMenu.Tables.Contains("Fields") Then

            For Each dtApplication As DataTable In ActiveDevice.CurrentDevice.DeviceDataSet.Tables
                ' Only the tables named in the first Case are processed; every other table skips
                ' straight to the next one.
                Select Case dtApplication.TableName
                    Case "TabCan", "TabDatalogger", "CAN_Id", "CANLineSettings", "ELFData", "Channels", _
                        "CalibrationGroups", "CalibrationMaps", "CalibrationScalings", "CalibrationLimits", _
                        "CalibrationValues", "CalibrationCurves", "CalibrationCuboids", "CalibrationSharedAxes", _
                        "CalibrationTypes", "DeviceInformation"
                    Case Else
                        Continue For
                End Select

                For Each dcColumn As DataColumn In dtApplication.Columns
                    Dim pApplicationFieldId As String
                    Dim pApplicationFieldName As String

                    ' Each field ID is the table name and column name joined by a dot; a Name
                    ' column in Channels gives ID Channels.Name, with L0 and L1 both set to Name.
                    pApplicationFieldId = dtApplication.TableName & "." & dcColumn.ColumnName
                    pApplicationFieldName = dcColumn.ColumnName

                    Dim doAdded As Boolean = False
                    ' A linear scan over the existing Fields rows finds an ID already present.
                    ' Rows added earlier in this same run are found too, so no ID is added twice.
                    For Each drNew As DataRow In IxdeLio.Generico.SharedVars.ApplicationMenu.Tables("Fields").Rows
                        If CStr(drNew("ID")) = pApplicationFieldId Then
                            doAdded = True
                            Exit For
                        End If
                    Next

                    If doAdded = False Then
                        Dim drNew As DataRow = IxdeLio.Generico.SharedVars.ApplicationMenu.Tables("Fields").NewRow

                        drNew("ID") = pApplicationFieldId
                        drNew("L0") = pApplicationFieldName
                        drNew("L1") = pApplicationFieldName

                        IxdeLio.Generico.SharedVars.ApplicationMenu.Tables("Fields").Rows.Add(drNew)
                        ' Marks the menu as changed so it is written out once after all tables are
                        ' scanned, not once per added row.
                        doApplicationMenu = True
                    End If
                Next
            Next

            If doApplicationMenu Then
                SaveMenuToXml("IxdeLio", IxdeLio.Generico.SharedVars.ApplicationMenu)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passes the application name and menu DataSet to GallaNor.EvneZa.SalvaMenuInXML.
    ''' RegisterMenuFields calls it with the name IxdeLio.
    ''' </summary>
    Private Sub SaveMenuToXml(ByVal NomeApplicazione As String, ByVal ApplicationMenu As DataSet)
        GallaNor.EvneZa.SalvaMenuInXML(NomeApplicazione, ApplicationMenu)
    End Sub


End Module
End Namespace
