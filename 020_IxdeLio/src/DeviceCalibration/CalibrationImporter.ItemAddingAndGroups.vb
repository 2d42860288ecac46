' Adds a new calibration item (a value, curve, shared axis, map or cuboid) to the active device's
' data set. It also enables or disables each editor panel's group controls, depending on whether
' that panel's table holds rows. AddCalibrationItem first gets the existing objects sorted by
' RicavaOggettiSenzaBuchi; if any of them overlap, it lists them and stops. Otherwise it proposes
' a byte offset, lets the user edit it, inserts a row with per-table defaults, commits the data
' set and reloads the matching panel. The group-refresh methods then update the group bars, the
' link buttons and the group grids from the row counts. LoadTranslationsCollapsedState copies a
' stored collapse flag into a shared variable and two check items.
Imports ECTDbClassLibrary
Imports GallaNor

Namespace DeviceCalibration
Partial Module CalibrationImporter
    ''' <summary>
    ''' Set to True once the user has accepted an offset, whichever table is named; this file only
    ''' ever sets it, never clears it.
    ''' </summary>
    Public CalibrationItemAdded As Boolean

    ''' <summary>
    ''' tableName picks the table and the defaults for the new row; a name matched by no Case adds
    ''' nothing, but CalibrationItemAdded is still set and all group bars are still refreshed.
    ''' </summary>
    Public Sub AddCalibrationItem(ByVal tableName As String)
        ' Both arrays start empty (upper bound -1) and are read after the next call, as the sorted
        ' objects and the overlapping objects of the active descriptor.
        Dim sortedObjects(-1) As OggettoDescrittoreClassFromDatabase
        Dim overlappingObjects(-1) As OggettoDescrittoreClassFromDatabase

        ECTCalibrationMethods.RicavaOggettiSenzaBuchi(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, sortedObjects, overlappingObjects, DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo, False, False, "", False)

        Dim nextOffset As Integer
        ' Any overlap blocks the addition, since no free offset could be proposed from a list that
        ' overlaps.
        If overlappingObjects.Length > 0 Then
            Dim message As String = ""
            Dim lastIndex As Integer = UBound(overlappingObjects)
            ' At most 40 objects are named (indexes 0 to 39); index 40 adds a single "..." line,
            ' and later indexes add nothing, so 100 overlaps still give 40 names plus "...".
            For index As Integer = 0 To lastIndex
                If index < 40 Then
                    message = message + CType(overlappingObjects(index), OggettoDescrittoreClass).FactoryName
                    Dim objectType As Integer = CType(overlappingObjects(index), OggettoDescrittoreClass).tipo
                    ' The type label comes from BackupData rows where Type is
                    ' 'CalibrationObjectType' and ID is the object's tipo as two digits. Str(7)
                    ' gives " 7", Trim makes it "7" and PadLeft makes it "07"; a tipo of 12 stays
                    ' "12".
                    Dim typeRows() As DataRow = DeviceEditorControlRegistry.ControlRegistry.BackupData.Tables(0).Select("(Type='CalibrationObjectType') AND (ID='" + Trim(Str(objectType)).PadLeft(2, "0"c) + "')")
                    If typeRows.Length > 0 Then
                        ' The label is read from the column named by the selected language, so the
                        ' text shown follows the current UI language; with no matching row, only
                        ' the name is listed.
                        message = message + " (" + CStr(typeRows(0)(IxdeLio.Generico.SharedVars.Extern_LinguaSel)) + ")"
                    End If
                    message = message + vbCrLf
                ElseIf index = 40 Then
                    message = message + "..." + vbCrLf
                End If
            Next
            ' The list is passed as the only argument of message 35, led by a line break so that
            ' the names start on their own line.
            Dim messageArgs() As String = New String() {vbCrLf + message}
            CymeTix.Filtered_Gestione_MsgBox(IxdeLio.Generico.SharedVars.CurrentForm, IxdeLio.Generico.SharedVars.extern_DialogIsActive, IxdeLio.Generico.SharedVars.ApplicationMenu, IxdeLio.Generico.SharedVars.CommonMenu, IxdeLio.Generico.SharedVars.Extern_LinguaSel, vbOKOnly, 35, messageArgs)
            Exit Sub
        Else
            ' The proposed offset is the first byte after the last sorted object: a start of 100
            ' with a length of 8 gives 108. When UBound is not above zero, 0 is proposed instead.
            If UBound(sortedObjects) > 0 Then
                nextOffset = CType(sortedObjects(UBound(sortedObjects)), OggettoDescrittoreClass).byte_inizio.QByte + CType(sortedObjects(UBound(sortedObjects)), OggettoDescrittoreClass).lunghezza_in_bytes.QByte
            Else
                nextOffset = 0
            End If
        End If
        Dim offsetByte As Integer = nextOffset
        Dim cancelled As Boolean
        ' Loops until a non-negative offset is entered. A negative entry such as -5 shows the
        ' prompt again, pre-filled with nextOffset by the line below. A non-negative value below
        ' nextOffset, such as 50 against 108, ends the loop and is used as entered.
        Do
            If offsetByte < nextOffset Then offsetByte = nextOffset
            Dim inputArgs(-1) As String
            ' Val turns the typed text into a number, so text that is not numeric yields 0, which
            ' is accepted; CInt then rounds any fraction.
            offsetByte = CInt(Val(IxdeLioSharedFunctionsModule.Filtered_Gestione_InputBox(IxdeLio.Generico.SharedVars, IxdeLio.Generico.SharedVars.ApplicationMenu, IxdeLio.Generico.SharedVars.CommonMenu, IxdeLio.Generico.SharedVars.Extern_LinguaSel, 6, inputArgs, Trim(Str(offsetByte)), "", cancelled, False)))
            ' Cancelling leaves the data set and CalibrationItemAdded unchanged.
            If cancelled Then Exit Sub
        Loop Until offsetByte >= 0

        CalibrationItemAdded = True

        Select Case tableName
            Case "CalibrationValues"
                Dim table As DataTable = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName)
                ' The values panel stays hidden while the row is added and the panel reloaded, and
                ' is shown again at the end of this Case.
                DeviceEditorControlRegistry.ControlRegistry.GetValues().VALUES_ALL.Visible = False

                ' The count is read before the row is added, so itemCount + 1 below is the count
                ' after the addition: for example, 5 values before gives "6" in the navigator
                ' text.
                Dim itemCount As Integer = DeviceEditorControlRegistry.ControlRegistry.GetValues().Values_Navigator.BindingSource.Count
                Dim newRow As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).NewRow
                Dim existingRows() As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).Select("CalibrationTypeID = '" + Replace(DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") + "'")

                ' The defaults depend on whether the active descriptor already has values: if it
                ' does, UINT8 with one byte; if not, FLOAT with NByte 32. NByteSingleValue is 1 in
                ' both cases.
                If existingRows.Length > 0 Then
                    newRow.Item("Type") = LandaVik.LorneNex.CALIBRATION_VARIABLE_ECT_TYPE.UINT8
                    newRow.Item("NByte") = 1
                    newRow.Item("NByteSingleValue") = 1
                Else
                    newRow.Item("Type") = LandaVik.LorneNex.CALIBRATION_VARIABLE_ECT_TYPE.FLOAT
                    newRow.Item("NByte") = 32
                    newRow.Item("NByteSingleValue") = 1
                End If
                ' CalibrationTypeID ties the row to the active descriptor, the same key the Select
                ' above filters on; the offset is the one entered, at bit 0.
                newRow.Item("CalibrationTypeID") = DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo
                newRow.Item("OffsetByte") = offsetByte
                newRow.Item("OffsetBit") = 0

                DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).Rows.Add(newRow)
                ' Marks the device as changed before AcceptChanges, which clears the DataRow
                ' states, so the pending change is still recorded after the commit.
                DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                ' ExchangeFillingControlsFlag(True) returns the previous value, and the call two lines down
                ' puts it back, so the flag is True only while AcceptChanges runs. Keep the two
                ' calls paired around it.
                Dim previousFlag As Boolean = ExchangeFillingControlsFlag(True)
                DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()
                ExchangeFillingControlsFlag(previousFlag)

                ' The reload runs after the commit, so the panel is rebuilt from rows that are
                ' already in Unchanged state.
                UpdateChangeFlagAndRefresh()
                ShowCalibrationValues()
                DeviceEditorControlRegistry.ControlRegistry.GetValues().VALUES_ALL.Visible = True

                DeviceEditorControlRegistry.ControlRegistry.GetValues().Values_Navigator_Text.Text = Trim(Str(itemCount + 1))
                CalibrationItemAdded = True

                table = Nothing
            ' A new curve defaults to INT16 in 2 bytes, not equispaced, with a single breakpoint;
            ' the rest of the steps match the values Case but use the curves panel.
            Case "CalibrationCurves"
                Dim table As DataTable = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName)
                DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ARRAY_ALL.Visible = False

                Dim itemCount As Integer = DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Count
                Dim newRow As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).NewRow
                Dim existingRows() As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).Select("CalibrationTypeID = '" + Replace(DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") + "'")

                newRow.Item("Type") = LandaVik.LorneNex.CALIBRATION_VARIABLE_ECT_TYPE.INT16
                newRow.Item("NByte") = 2
                newRow.Item("Equispaced") = False
                newRow.Item("NByteSingleValue") = 1
                newRow.Item("BreakPoint1_Count") = 1
                newRow.Item("CalibrationTypeID") = DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo
                newRow.Item("OffsetByte") = offsetByte
                newRow.Item("OffsetBit") = 0

                DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).Rows.Add(newRow)
                DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                Dim previousFlag As Boolean = ExchangeFillingControlsFlag(True)
                DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()
                ExchangeFillingControlsFlag(previousFlag)

                UpdateChangeFlagAndRefresh()
                ' LoadCurves rebuilds the curves panel from the table, which now includes the new
                ' row.
                LoadCurves()
                DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ARRAY_ALL.Visible = True

                DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().Navigator_text.Text = Trim(Str(itemCount + 1))
                CalibrationItemAdded = True

                table = Nothing
            Case "CalibrationSharedAxes"
                Dim table As DataTable = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName)
                DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().ARRAY_ALL.Visible = False

                Dim itemCount As Integer = DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Count
                Dim newRow As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).NewRow
                Dim existingRows() As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).Select("CalibrationTypeID = '" + Replace(DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") + "'")

                ' A new shared axis defaults to FLOAT_16, 2 bytes, with one breakpoint (not
                ' equispaced where its table has the flag: the shared axes' table has none).
                newRow.Item("Type") = LandaVik.LorneNex.CALIBRATION_VARIABLE_ECT_TYPE.FLOAT_16
                newRow.Item("NByte") = 2
                If newRow.Table.Columns.Contains("Equispaced") Then newRow.Item("Equispaced") = False
                newRow.Item("NByteSingleValue") = 1
                newRow.Item("BreakPoint1_Count") = 1
                newRow.Item("CalibrationTypeID") = DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo
                newRow.Item("OffsetByte") = offsetByte
                newRow.Item("OffsetBit") = 0

                DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).Rows.Add(newRow)
                DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                Dim previousFlag As Boolean = ExchangeFillingControlsFlag(True)
                DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()
                ExchangeFillingControlsFlag(previousFlag)

                UpdateChangeFlagAndRefresh()
                ' The shared axes tab is set up from ElfOriented before LoadSharedAxes fills it.
                SetSharedAxesTab(DeviceContext.ActiveDevice.CurrentDevice.ElfOriented)
                LoadSharedAxes()
                DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().ARRAY_ALL.Visible = True

                DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().Navigator_text.Text = Trim(Str(itemCount + 1))
                CalibrationItemAdded = True

                table = Nothing
            ' A new map defaults to UINT16 with NByte 3, not equispaced, with one breakpoint on
            ' each of the two axes.
            Case "CalibrationMaps"
                Dim table As DataTable = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName)
                DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ARRAY_ALL.Visible = False

                Dim itemCount As Integer = DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Count
                Dim newRow As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).NewRow
                Dim existingRows() As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).Select("CalibrationTypeID = '" + Replace(DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") + "'")

                newRow.Item("Type") = LandaVik.LorneNex.CALIBRATION_VARIABLE_ECT_TYPE.UINT16
                newRow.Item("NByte") = 3
                newRow.Item("Equispaced") = False
                newRow.Item("NByteSingleValue") = 1
                newRow.Item("BreakPoint1_Count") = 1
                newRow.Item("BreakPoint2_Count") = 1
                newRow.Item("CalibrationTypeID") = DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo
                newRow.Item("OffsetByte") = offsetByte
                newRow.Item("OffsetBit") = 0

                DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).Rows.Add(newRow)
                DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                Dim previousFlag As Boolean = ExchangeFillingControlsFlag(True)
                DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()
                ExchangeFillingControlsFlag(previousFlag)

                UpdateChangeFlagAndRefresh()
                LoadMaps()
                DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ARRAY_ALL.Visible = True

                DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().Navigator_text.Text = Trim(Str(itemCount + 1))
                CalibrationItemAdded = True

                table = Nothing
            ' A new cuboid defaults to UINT16 with NByte 4 and one breakpoint on each of the two
            ' axes; no Equispaced value is written for this table.
            Case "CalibrationCuboids"
                Dim table As DataTable = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName)
                DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ARRAY_ALL.Visible = False

                Dim itemCount As Integer = DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Count
                Dim newRow As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).NewRow
                Dim existingRows() As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).Select("CalibrationTypeID = '" + Replace(DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") + "'")

                newRow.Item("Type") = LandaVik.LorneNex.CALIBRATION_VARIABLE_ECT_TYPE.UINT16
                newRow.Item("NByte") = 4
                newRow.Item("NByteSingleValue") = 1
                newRow.Item("BreakPoint1_Count") = 1
                newRow.Item("BreakPoint2_Count") = 1
                newRow.Item("CalibrationTypeID") = DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo
                newRow.Item("OffsetByte") = offsetByte
                newRow.Item("OffsetBit") = 0

                DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tableName).Rows.Add(newRow)
                DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                Dim previousFlag As Boolean = ExchangeFillingControlsFlag(True)
                DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()
                ExchangeFillingControlsFlag(previousFlag)

                UpdateChangeFlagAndRefresh()
                ' Unlike the other Cases, the cuboids panel is refreshed through
                ' RefreshCalibrationView rather than a dedicated load method.
                RefreshCalibrationView()
                DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ARRAY_ALL.Visible = True

                DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().Navigator_text.Text = Trim(Str(itemCount + 1))
                CalibrationItemAdded = True

                table = Nothing
            Case Else

        End Select
        ' Every panel's group controls are refreshed, not only the one that was changed, so each
        ' bar matches its table's current row count.
        RefreshValuesGroups()
        RefreshArrayGroups(DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain(), DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCurves"))
        RefreshArrayGroups(DeviceEditorControlRegistry.ControlRegistry.GetMapsMain(), DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationMaps"))
        RefreshArrayGroups(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain(), DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCuboids"))
        RefreshArrayGroups(DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain(), DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationSharedAxes"))

    End Sub

    ''' <summary>
    ''' Does nothing when the channels panel is not present. Otherwise it enables groups 0–3 and 5–7
    ''' of the channels bar when the Channels table has rows.
    ''' </summary>
    Public Sub RefreshChannelsGroups()
        If DeviceEditorControlRegistry.ControlRegistry.GetChannels() Is Nothing Then Exit Sub

        Dim channelCount As Integer = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Rows.Count

        With DeviceEditorControlRegistry.ControlRegistry.GetChannels()
            ' Each ChangeGroup call passes whether the Channels table has at least one row as its
            ' third argument; with zero rows, every group listed here gets False.
            DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsBar.ChangeGroup(7, Nothing, channelCount > 0, Nothing)
            DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsBar.ChangeGroup(6, Nothing, channelCount > 0, Nothing)
            ' Item 60 gets ElfOriented as its sixth ChangeItem argument, True or False, whatever
            ' the channel count.
            If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
                DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsBar.ChangeItem(60, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Else
                DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsBar.ChangeItem(60, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            End If
            DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsBar.ChangeGroup(5, Nothing, channelCount > 0, Nothing)
            ' Group 4 also needs HasDataloggerTable(); because And does not short-circuit, that
            ' function is called even when there are no channels.
            DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsBar.ChangeGroup(4, Nothing, channelCount > 0 And HasDataloggerTable(), Nothing)
            DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsBar.ChangeGroup(2, Nothing, channelCount > 0, Nothing)
            DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsBar.ChangeGroup(3, Nothing, channelCount > 0, Nothing)
            DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsBar.ChangeGroup(1, Nothing, channelCount > 0, Nothing)
            DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsBar.ChangeGroup(0, Nothing, channelCount > 0, Nothing)

            .CHANNELS_eliminaLinkAGruppo.Enabled = channelCount > 0
            .CHANNELS_AggiungiLinkAGruppo.Enabled = channelCount > 0
            ' With no channels left, the group grid is emptied and reset to a white background, so
            ' no stale group rows remain on screen.
            If channelCount = 0 Then
                .CHANNELS_Groups.Rows.Clear()
                .CHANNELS_Groups.BackgroundColor = Color.White
            End If

        End With

    End Sub

    ''' <summary>
    ''' Works like RefreshChannelsGroups, but it also returns when the data set has no
    ''' VirtualChannels table, and it has no group 4 and no item 60.
    ''' </summary>
    Public Sub RefreshVirtualChannelsGroups()
        If DeviceEditorControlRegistry.ControlRegistry.GetVirtualChannels() Is Nothing Then Exit Sub
        If Not DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("VirtualChannels") Then Exit Sub

        Dim virtualChannelCount As Integer = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels").Rows.Count

        With DeviceEditorControlRegistry.ControlRegistry.GetVirtualChannels()
            ' Groups 0–3 and 5–7 follow whether any virtual channel rows exist.
            .VirtualChannelsBar.ChangeGroup(7, Nothing, virtualChannelCount > 0, Nothing)
            .VirtualChannelsBar.ChangeGroup(6, Nothing, virtualChannelCount > 0, Nothing)
            .VirtualChannelsBar.ChangeGroup(5, Nothing, virtualChannelCount > 0, Nothing)
            .VirtualChannelsBar.ChangeGroup(2, Nothing, virtualChannelCount > 0, Nothing)
            .VirtualChannelsBar.ChangeGroup(3, Nothing, virtualChannelCount > 0, Nothing)
            .VirtualChannelsBar.ChangeGroup(1, Nothing, virtualChannelCount > 0, Nothing)
            .VirtualChannelsBar.ChangeGroup(0, Nothing, virtualChannelCount > 0, Nothing)

            .VIRTUALCHANNELS_eliminaLinkAGruppo.Enabled = virtualChannelCount > 0
            .VIRTUALCHANNELS_AggiungiLinkAGruppo.Enabled = virtualChannelCount > 0
            ' With zero rows, the group grid is cleared and its background set to white.
            If virtualChannelCount = 0 Then
                .VIRTUALCHANNELS_Groups.Rows.Clear()
                .VIRTUALCHANNELS_Groups.BackgroundColor = Color.White
            End If

        End With

    End Sub

    ''' <summary>
    ''' Enables groups 0–3, 6 and 7 of the values bar and the two link buttons only when
    ''' CalibrationValues has rows; with none, it clears the group grid.
    ''' </summary>
    Public Sub RefreshValuesGroups()
        If DeviceEditorControlRegistry.ControlRegistry.GetValues() Is Nothing Then Exit Sub

        Dim valueCount As Integer = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Rows.Count

        With DeviceEditorControlRegistry.ControlRegistry.GetValues()
            DeviceEditorControlRegistry.ControlRegistry.GetValues().ValuesBar.ChangeGroup(7, Nothing, valueCount > 0, Nothing)
            DeviceEditorControlRegistry.ControlRegistry.GetValues().ValuesBar.ChangeGroup(6, Nothing, valueCount > 0, Nothing)
            DeviceEditorControlRegistry.ControlRegistry.GetValues().ValuesBar.ChangeGroup(2, Nothing, valueCount > 0, Nothing)
            DeviceEditorControlRegistry.ControlRegistry.GetValues().ValuesBar.ChangeGroup(3, Nothing, valueCount > 0, Nothing)
            DeviceEditorControlRegistry.ControlRegistry.GetValues().ValuesBar.ChangeGroup(1, Nothing, valueCount > 0, Nothing)
            DeviceEditorControlRegistry.ControlRegistry.GetValues().ValuesBar.ChangeGroup(0, Nothing, valueCount > 0, Nothing)

            .VALUES_eliminaLinkAGruppo.Enabled = valueCount > 0
            .VALUES_AggiungiLinkAGruppo.Enabled = valueCount > 0
            If valueCount = 0 Then
                .Values_Groups.Rows.Clear()
                .Values_Groups.BackgroundColor = Color.White
            End If

        End With

    End Sub

    ''' <summary>
    ''' Shared by the curve, map, cuboid and shared-axis panels. Only arrayControl is checked for
    ''' Nothing, so the caller must always pass the panel's table, because its Rows are read
    ''' directly.
    ''' </summary>
    Public Sub RefreshArrayGroups(ByVal arrayControl As IxdeLio.ArrayContainerControl, ByVal table As DataTable)
        If arrayControl Is Nothing Then Exit Sub

        Dim rowCount As Integer = table.Rows.Count

        With arrayControl
            ' Array panels switch only groups 0, 1, 6 and 7; groups 2–5 are left as they are.
            .ArrayBar.ChangeGroup(7, Nothing, rowCount > 0, Nothing)
            .ArrayBar.ChangeGroup(6, Nothing, rowCount > 0, Nothing)
            .ArrayBar.ChangeGroup(1, Nothing, rowCount > 0, Nothing)
            .ArrayBar.ChangeGroup(0, Nothing, rowCount > 0, Nothing)

            .eliminaLinkAGruppo.Enabled = rowCount > 0
            .AggiungiLinkAGruppo.Enabled = rowCount > 0
            ' When the table is empty, the group grid is cleared and its background set to white,
            ' as the other group refreshes do.
            If rowCount = 0 Then
                .Groups.Rows.Clear()
                .Groups.BackgroundColor = Color.White
            End If

        End With

    End Sub

#Region "Traslations"
    ''' <summary>
    ''' Reads CollapseTranslations from the first TabCan row, so TabCan must hold at least one row;
    ''' CBool fails if the value cannot be converted.
    ''' </summary>
    Public Sub LoadTranslationsCollapsedState()
        IxdeLio.Generico.SharedVars.extern_TraslationsAreCollapsed = CBool(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0).Item("CollapseTranslations"))

        ' The two check items are set to opposite states from the same flag, so exactly one of
        ' them is checked.
        DeviceEditorHost.EditorStartup.CurrentDescriptor.TranslationDisabled.Checked = IxdeLio.Generico.SharedVars.extern_TraslationsAreCollapsed
        DeviceEditorHost.EditorStartup.CurrentDescriptor.TranslationEnabled.Checked = Not IxdeLio.Generico.SharedVars.extern_TraslationsAreCollapsed

    End Sub

#End Region

End Module
End Namespace
