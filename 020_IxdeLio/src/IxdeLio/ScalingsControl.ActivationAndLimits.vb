' Lets the user work with scalings in the editor: jump from a related-object row to that object's
' own editor, purge unused scalings, size the scaling layout, fill the limit combos and edit a
' scaling's gains and offsets. Every part works on ActiveDevice.CurrentDevice.DeviceDataSet, on
' the editors reached through ControlRegistry and on the tab controls of
' EditorStartup.CurrentDescriptor. VerificaLimiti calls RegolaLayoutScalature first, so the layout
' is resized even when no scaling is bound or current. Purging and editing both end by raising the
' device change flag and reloading the scaling data, so the grids match the dataset.
Imports BRISATIXDbClassLibrary
Imports GallaNor
Imports Generico
Imports DevComponents.DotNetBar
Imports DeviceEditorControlRegistry
Imports DeviceCalibration
Imports DeviceEditorHost
Imports DeviceContext

Namespace IxdeLio
Partial Public Class ScalingsControl
    Inherits UserControl

    ''' <summary>
    ''' Reads the current related-object row's TableName and picks the main tab, and for
    ''' calibrations also the inner tab. It then scans the target editor's BindingSource from
    ''' position 0 for the first row whose offset column equals this row's Offset and moves Position
    ''' there. If no row matches, the tabs still switch but the editor's position is left unchanged.
    ''' </summary>
    Public Sub AttivaOggetto()
        ' Rows or cells painted gray are treated as not navigable, so they are rejected before any
        ' column is read.
        If ScalingRelatedObjectsList.Rows.Count = 0 Then Exit Sub
        If ScalingRelatedObjectsList.CurrentRow Is Nothing Then Exit Sub
        If ScalingRelatedObjectsList.CurrentCell.Style.BackColor = Color.Gray Then Exit Sub
        If ScalingRelatedObjectsList.CurrentRow.DefaultCellStyle.BackColor = Color.Gray Then Exit Sub
        ' Both values are read before the table switch; DimensionIndex is used only by the curves,
        ' maps, cuboids and shared axes cases to pick a band tab.
        Dim DimensionIndex As Integer = ScalingRelatedObjectsList.CurrentRow.Cells("DimensionIndex").Value
        Dim Offset As Integer = ScalingRelatedObjectsList.CurrentRow.Cells("Offset").Value
        If ScalingRelatedObjectsList.Rows.Count > 0 Then
            If ScalingRelatedObjectsList.CurrentCell.RowIndex >= 0 Then


                ' A TableName matching no case leaves every tab and position as it was.
                Select Case CStr(ScalingRelatedObjectsList.CurrentRow.Cells("TableName").Value)

                    Case "Channels"
                        EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageChannels")
                        Dim MyPosition As Integer
                        ' Channels are matched on TabAdr, not OffsetByte. Example: if the list
                        ' holds 5 rows and the third has TabAdr 12 while Offset is 12, Position
                        ' becomes 2 and the loop stops.
                        For MyPosition = 0 To ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Count - 1
                            Dim MyRow As DataRow = CType(ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List(MyPosition), DataRowView).Row
                            If CInt(MyRow("TabAdr")) = Offset Then
                                ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Position = MyPosition
                                Exit For
                            End If
                        Next

                    ' Virtual channels only get their tab shown; no row is located for them.
                    Case "VirtualChannels"
                        EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageVirtualChannels")

                    Case "CalibrationValues"
                        EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageCalibrations")
                        ' Calibration objects need two tab switches: the outer Calibrations page,
                        ' then the inner page for the specific object kind.
                        EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationValues")
                        Dim MyPosition As Integer
                        For MyPosition = 0 To ControlRegistry.GetValues().Values_Navigator.BindingSource.Count - 1
                            Dim MyRow As DataRow = CType(ControlRegistry.GetValues().Values_Navigator.BindingSource.List(MyPosition), DataRowView).Row
                            If CInt(MyRow("OffsetByte")) = Offset Then
                                ControlRegistry.GetValues().Values_Navigator.BindingSource.Position = MyPosition
                                Exit For
                            End If
                        Next

                    Case "CalibrationCurves"
                        EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageCalibrations")
                        EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationCurves")
                        Dim MyPosition As Integer
                        For MyPosition = 0 To ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Count - 1
                            Dim MyRow As DataRow = CType(ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.List(MyPosition), DataRowView).Row
                            If CInt(MyRow("OffsetByte")) = Offset Then
                                ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Position = MyPosition
                                ' The band tab is set only inside the match, so when no row has
                                ' this OffsetByte the array tab keeps its previous selection.
                                ControlRegistry.GetCurvesMain().ArrayTabControl.SelectedTab = ControlRegistry.GetCurvesMain().ArrayTabControl.Tabs(CalibrationImporter.BandNameForIndex(DimensionIndex))
                                Exit For
                            End If
                        Next


                    Case "CalibrationMaps"
                        EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageCalibrations")
                        EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationMaps")
                        Dim MyPosition As Integer
                        For MyPosition = 0 To ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Count - 1
                            Dim MyRow As DataRow = CType(ControlRegistry.GetMapsMain().MyNavigator.BindingSource.List(MyPosition), DataRowView).Row
                            If CInt(MyRow("OffsetByte")) = Offset Then
                                ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Position = MyPosition
                                ControlRegistry.GetMapsMain().ArrayTabControl.SelectedTab = ControlRegistry.GetMapsMain().ArrayTabControl.Tabs(CalibrationImporter.BandNameForIndex(DimensionIndex))
                                Exit For
                            End If
                        Next

                    Case "CalibrationCuboids"
                        EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageCalibrations")
                        EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationCuboids")
                        Dim MyPosition As Integer
                        For MyPosition = 0 To ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Count - 1
                            Dim MyRow As DataRow = CType(ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.List(MyPosition), DataRowView).Row
                            If CInt(MyRow("OffsetByte")) = Offset Then
                                ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Position = MyPosition
                                ControlRegistry.GetCuboidsMain().ArrayTabControl.SelectedTab = ControlRegistry.GetCuboidsMain().ArrayTabControl.Tabs(CalibrationImporter.BandNameForIndex(DimensionIndex))
                                Exit For
                            End If
                        Next


                    Case "CalibrationSharedAxes"
                        EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageCalibrations")
                        ' Only the shared axes case checks that its inner tab page exists; if it
                        ' does not, the main tab switch is the only effect.
                        If EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationSharedAxes") IsNot Nothing Then
                            EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationSharedAxes")
                            Dim MyPosition As Integer
                            For MyPosition = 0 To ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Count - 1
                                Dim MyRow As DataRow = CType(ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.List(MyPosition), DataRowView).Row
                                If CInt(MyRow("OffsetByte")) = Offset Then
                                    ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Position = MyPosition
                                    ControlRegistry.GetSharedAxesMain().ArrayTabControl.SelectedTab = ControlRegistry.GetSharedAxesMain().ArrayTabControl.Tabs(CalibrationImporter.BandNameForIndex(DimensionIndex))
                                    Exit For
                                End If
                            Next
                        End If

                End Select


            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the Enter key triggers navigation; other keys keep the grid's normal handling.
    ''' </summary>
    Private Sub ScalingKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ScalingRelatedObjectsList.KeyDown
        If e.KeyCode = Keys.Enter Then AttivaOggetto()
    End Sub

    ''' <summary>
    ''' The whole descriptor is disabled and the wait cursor shown while the purge and the reloads
    ''' after it run, so the user cannot edit in the meantime.
    ''' </summary>
    Private Sub Scalings_Navigator_EliminaInutilizzati_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Scalings_Navigator_EliminaInutilizzati.Click
        EditorStartup.CurrentDescriptor.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        PurgeUnusedScalings()
        Me.Cursor = Cursors.Default
        EditorStartup.CurrentDescriptor.Enabled = True
    End Sub

    ''' <summary>
    ''' Hands the device dataset to ZenbeDor.EliminaScalatureInutilizzate and sets the logical
    ''' change flag only when that call returns True. It then refreshes the change flag, clears the
    ''' scaling filters and reloads both the scaling data and the related-objects list, in that
    ''' order.
    ''' </summary>
    Private Sub PurgeUnusedScalings()

        Dim MyDeviceDataSet As DataSet

        With ActiveDevice.CurrentDevice
            MyDeviceDataSet = .DeviceDataSet
            Dim MyResult As Boolean = ZenbeDor.EliminaScalatureInutilizzate(MyDeviceDataSet)
            ' The dataset is assigned back through the DeviceDataSet property whether or not the
            ' call reported a change.
            .DeviceDataSet = MyDeviceDataSet
            If MyResult Then ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

        End With

        CalibrationImporter.UpdateChangeFlagAndRefresh()
        ResetScalingFilters()
        CaricaDatiScala()
        AggiornaListaScalingCollegati()

    End Sub

    ''' <summary>
    ''' Sizes three rows of ScalingScenariosLayout. The scalings row is always 130 times
    ''' ScaleFactor. The limits row is 144 times ScaleFactor only when some CalibrationScalings row
    ''' has Type 2. The enumerators row is 130 times ScaleFactor only when CommonModuleAC.CheckDev()
    ''' returns true and an Enumerators table exists. Example with ScaleFactor 1.25: CInt(162.5)
    ''' rounds to even and gives 162, and 144 gives 180, so with limits but no enumerators the total
    ''' is 162 + 180 + 0 + 4 = 346.
    ''' </summary>
    Public Sub RegolaLayoutScalature()
        Dim EnumeratorsExist As Boolean = False
        Dim ScalingsOfTypeLinearEquivalentMapsExist As Boolean = False
        If ActiveDevice.CurrentDevice.DeviceDataSet IsNot Nothing Then
            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationScalings") Then
                If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings").Select("Type = 2").Length > 0 Then
                    ScalingsOfTypeLinearEquivalentMapsExist = True
                End If
            End If
            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("Enumerators") Then
                EnumeratorsExist = True
            End If
        End If
        Dim ScalingsHeight As Integer = CInt(ControlRegistry.ScaleFactor * 130)
        Dim LimitsHeight As Integer = 0
        Dim EnumeratorsHeight As Integer = 0


        ' The border is reset to None first, so it becomes Single only when at least one optional
        ' section is shown on this call.
        ScalingScenariosLayout.CellBorderStyle = TableLayoutPanelCellBorderStyle.None
        If ScalingsOfTypeLinearEquivalentMapsExist Then
            LimitsHeight = CInt(ControlRegistry.ScaleFactor * 144)
            ScalingScenariosLayout.CellBorderStyle = TableLayoutPanelCellBorderStyle.Single
            ' This method only enables the limits and enumerators groups; it never disables them
            ' when their data is absent.
            ControlRegistry.GetScalings().Scaling_limits_data_group.Enabled = True
        End If
        If CommonModuleAC.CheckDev() Then
            If EnumeratorsExist Then
                EnumeratorsHeight = CInt(ControlRegistry.ScaleFactor * 130)
                ScalingScenariosLayout.CellBorderStyle = TableLayoutPanelCellBorderStyle.Single
                ControlRegistry.GetScalings().Scaling_enumerators_data_group.Enabled = True
            End If
        End If

        ScalingScenariosLayout.ColumnStyles(0).Width = 20
        ScalingScenariosLayout.RowStyles(0).Height = CInt(ScalingsHeight)
        ScalingScenariosLayout.RowStyles(1).Height = CInt(LimitsHeight)
        ScalingScenariosLayout.RowStyles(2).Height = CInt(EnumeratorsHeight)
        ScalingScenariosLayout.Height = CInt(ScalingsHeight + LimitsHeight + EnumeratorsHeight + 4)
        ' The outer ScalingsLayout row gets the same total as the inner panel, so the container
        ' grows and shrinks with it.
        ScalingsLayout.RowStyles(2).Height = CInt(ScalingsHeight + LimitsHeight + EnumeratorsHeight + 4)

    End Sub

    ''' <summary>
    ''' Runs the layout step, then, only if scalings are bound and a current row exists, rebuilds
    ''' the limit type, limit mode and range correction combos. In each combo it selects the value
    ''' stored in the current scaling row.
    ''' </summary>
    Public Sub VerificaLimiti()
        RegolaLayoutScalature()

        If Not ControlRegistry.EditorFlagScalingsBound Then Exit Sub
        If ControlRegistry.GetScalings().ScalingsNavigator.BindingSource.Current Is Nothing Then Exit Sub

        ' The row is taken from List at Position, which is the same entry as Current in the check
        ' above.
        Dim MyRow As DataRow = CType(ControlRegistry.GetScalings().ScalingsNavigator.BindingSource.List(ControlRegistry.GetScalings().ScalingsNavigator.BindingSource.Position), DataRowView).Row


        Dim MyRows() As DataRow

        ControlRegistry.GetScalings().LimitTypeList.Items.Clear()
        ' The "-" entry at index 0 is the fallback selection for scalings without a valid limit
        ' type.
        ControlRegistry.GetScalings().LimitTypeList.Items.Add("-")

        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationLimits") Then
            ' Only limits with Type below 20 are listed, sorted by Type, and only those whose
            ' CalibrationTypeID equals the device's NomeDesAttivo. The description column is
            ' chosen by language: Str(2) gives " 2", Trim removes the space, and the column read
            ' is DescL2.
            MyRows = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationLimits").Select("Type < 20", "Type")


            For DataPosition As Integer = 0 To MyRows.Length - 1


                If CStr(MyRows(DataPosition)("CalibrationTypeID")) = ActiveDevice.CurrentDevice.NomeDesAttivo Then
                    ControlRegistry.GetScalings().LimitTypeList.Items.Add(Trim(CStr(MyRows(DataPosition)("Type"))) & " -> " & CStr(MyRows(DataPosition)("DescL" & Trim(Str(SharedVars.extern_Selected_Language)))))
                End If

            Next
        End If

        ' SCALINGTYPE_2 is enabled only when at least one real limit was added beside "-".
        ControlRegistry.GetScalings().SCALINGTYPE_2.Enabled = ControlRegistry.GetScalings().LimitTypeList.Items.Count > 1
        ' Val returns 0 for non-numeric text, so a zero, negative or unreadable LimitType leaves
        ' the selection to the fallback below.
        If CInt(Val(MyRow("LimitType"))) > 0 Then
            Dim ValoreTipo As Integer = CInt(Val(MyRow("LimitType")))
            CalibrationImporter.SelectComboItemByNumber(ControlRegistry.GetScalings().LimitTypeList, ValoreTipo)
        End If

        ' A SelectedIndex of -1 here means nothing was selected, so "-" is selected instead.
        If ControlRegistry.GetScalings().LimitTypeList.SelectedIndex = -1 Then ControlRegistry.GetScalings().LimitTypeList.SelectedIndex = 0

        ' RICAVO LIMIT MODE

        ControlRegistry.GetScalings().LimitModeList.Items.Clear()

        ' The mode list always has exactly three entries, 0 to 2, whose texts come from
        ' VoceDiDatabaseMenu with the keys LISTLIMITLINK0 to LISTLIMITLINK2.
        For DataPosition As Integer = 0 To 2
            ControlRegistry.GetScalings().LimitModeList.Items.Add(Trim(DataPosition) & " -> " & VoceDiDatabaseMenu(SharedVars, EditorStartup.CurrentDescriptor.Name, "LISTLIMITLINK" & Trim(Str(DataPosition)), Nothing))
        Next

        Dim ValoreAttivo As Integer = CInt(Val(MyRow("LimitMode")))
        CalibrationImporter.SelectComboItemByNumber(ControlRegistry.GetScalings().LimitModeList, ValoreAttivo)

        ' RICAVO RANGE CORRECTION MODE
        ControlRegistry.GetScalings().BPRANGEList.Items.Clear()

        ' Same three-entry pattern for the range correction list, with the keys LISTEQSRM0 to
        ' LISTEQSRM2.
        For DataPosition As Integer = 0 To 2
            ControlRegistry.GetScalings().BPRANGEList.Items.Add(Trim(DataPosition) & " -> " & VoceDiDatabaseMenu(SharedVars, EditorStartup.CurrentDescriptor.Name, "LISTEQSRM" & Trim(Str(DataPosition)), Nothing))
        Next

        ValoreAttivo = CInt(Val(MyRow("RangeCorrectionModeForEquiSpacedBP")))
        CalibrationImporter.SelectComboItemByNumber(ControlRegistry.GetScalings().BPRANGEList, ValoreAttivo)

    End Sub

    ''' <summary>
    ''' Copies ID, Type, G1, O1, G2 and O2 of the current scaling into a row made by NewRow, which
    ''' is never added to the table, and opens FrmScalingEdit on it as a modal dialog. When the
    ''' dialog is confirmed, only G1, O1, G2 and O2 are written back to the bound row; ID and Type
    ''' are never changed here.
    ''' </summary>
    Private Sub Button_Edit_Scaling_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Edit_Scaling.Click


        If ControlRegistry.GetScalings().ScalingsNavigator.BindingSource.List.Count = 0 Then Exit Sub
        Dim FormEditScaling As New FrmScalingEdit

        Dim My_DataRow As DataRow = CType(ControlRegistry.GetScalings().ScalingsNavigator.BindingSource.Current, DataRowView).Row

        Dim DefaultScaling As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings").NewRow
        DefaultScaling("ID") = My_DataRow("ID")
        DefaultScaling("Type") = My_DataRow("Type")
        DefaultScaling("G1") = My_DataRow("G1")
        DefaultScaling("O1") = My_DataRow("O1")
        DefaultScaling("G2") = My_DataRow("G2")
        DefaultScaling("O2") = My_DataRow("O2")

        ' APRO LA FINESTRA PER LA MODIFICA


        CalibrationImporter.CurrentMode.Row = DefaultScaling
        ' CalibrationImporter.CurrentMode is filled before Inizializza runs.
        CalibrationImporter.CurrentMode.AttivaDecimaliScalatura = 0

        FormEditScaling.Inizializza()

        ' The previous extern_DialogIsActive value is saved and restored, so a dialog opened from
        ' within another dialog hands back the outer state instead of forcing False.
        Dim MyDialogIsActive As Boolean = SharedVars.extern_DialogIsActive
        SharedVars.extern_DialogIsActive = True
        FormEditScaling.ShowDialog(SharedVars.CurrentForm)
        SharedVars.extern_DialogIsActive = MyDialogIsActive
        ' A form shown with ShowDialog is not disposed on close, so it is disposed explicitly.
        FormEditScaling.Dispose()


        ' COSA E' SUCCESSO ?
        If CalibrationImporter.CurrentMode.Confirmed Then
            CType(ControlRegistry.GetScalings().ScalingsNavigator.BindingSource.Current, DataRowView).Row("G1") = CalibrationImporter.CurrentMode.Row("G1")
            CType(ControlRegistry.GetScalings().ScalingsNavigator.BindingSource.Current, DataRowView).Row("O1") = CalibrationImporter.CurrentMode.Row("O1")

            CType(ControlRegistry.GetScalings().ScalingsNavigator.BindingSource.Current, DataRowView).Row("G2") = CalibrationImporter.CurrentMode.Row("G2")
            CType(ControlRegistry.GetScalings().ScalingsNavigator.BindingSource.Current, DataRowView).Row("O2") = CalibrationImporter.CurrentMode.Row("O2")


            ' The scaling data is reloaded before the device aligns channel and calibration
            ' minimums and maximums, then the change flag is set and refreshed.
            CaricaDatiScala()
            ' Allineamento semi-automatico di minimo e massimo di canale
            ActiveDevice.CurrentDevice.VerificaMinimiEMassimi_CanaliECalibrazioni()

            ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
            CalibrationImporter.UpdateChangeFlagAndRefresh()
        End If

    End Sub

End Class
End Namespace
