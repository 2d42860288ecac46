' Fills the device editor's logger, oscilloscope and memory-download views from the active
' device's DataSet, and stores and restores grid column widths as user settings.
' FillDataLoggerFields copies the first TabDatalogger row into the logger control.
' RefreshOscilloscopeTab and ShowMemoryDownloadTab build a TabPage for the descriptor's MainTabs
' and add it while ExchangeFillingControlsFlag is True, then hand back the previous flag value.
' The column-width routines key each column whose AutoSizeMode is NotSet as the first argument
' plus "." plus the column name, with Unit "ColumnSize". The Apply routines read these records
' through LoadUserSettings, and the Save routine writes them through SyncUserSettings.
Imports IxneLor.FormAndControlModule
Imports GallaNor.CommonModuleAC
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports ECTDbClassLibrary
Imports DevComponents.DotNetBar.SuperGrid
Imports Microsoft.VisualBasic.CompilerServices
Imports DeviceContext
Imports DeviceEditorHost
Imports DeviceEditorControlRegistry
#Disable Warning BC42105, BC42106, BC42107, BC42322, BC42016
Namespace DeviceCalibration
Partial Module CalibrationImporter
    ''' <summary>
    ''' Reads only Rows(0) of TabDatalogger, so the table must exist and hold at least one row.
    ''' Optional columns follow one pattern. When the column exists, its text comes from the row and
    ''' the box is enabled. When it is absent, a fixed default is shown and the box is disabled, so
    ''' the user cannot edit a value the table cannot store.
    ''' </summary>
    Public Sub FillDataLoggerFields(ByVal e As IxdeLio.DataLoggerControl)
        Dim rElable As DataRow
        rElable = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDatalogger").Rows(0)

        ' Tables("TabDatalogger") here and rElable.Table further down name the same table, so both
        ' styles of column check are equivalent.
        If (ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDatalogger").Columns.Contains("AvailableBytes")) = True Then
            e.Value_AvailableBytes.Text = rElable("AvailableBytes")
            e.Value_AvailableBytes.Enabled = True

        Else
            ' Default used only when the column is missing. The box is disabled, so this text is
            ' for display only.
            e.Value_AvailableBytes.Text = "8388608"
            e.Value_AvailableBytes.Enabled = False
        End If

        ' 20/04/06 funzione per tutti gli strumenti con bootloader maxfrime
        If (ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDatalogger").Columns.Contains("ChannelsCount_OffLine")) = True Then
            e.Value_ChannelsCount_OffLine.Text = rElable("ChannelsCount_OffLine")
            e.Value_ChannelsCount_OffLine.Enabled = True

        Else
            e.Value_ChannelsCount_OffLine.Text = "64"
            e.Value_ChannelsCount_OffLine.Enabled = False

        End If


        If (ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDatalogger").Columns.Contains("MaxDownloadBuffer")) = True Then
            e.Value_MaxDownloadBuffer.Text = rElable("MaxDownloadBuffer")
                e.Value_MaxDownloadBuffer.Enabled = True

        Else
            e.Value_MaxDownloadBuffer.Text = "8192"
            e.Value_MaxDownloadBuffer.Enabled = False
        End If
        If (ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDatalogger").Columns.Contains("PageAlignment")) = True Then
            e.Value_PageAlignment.Text = rElable("PageAlignment")
            e.Value_PageAlignment.Enabled = True

        Else
            e.Value_PageAlignment.Text = "32"
            e.Value_PageAlignment.Enabled = False
        End If


        ' These four address columns are read without a check. Indexing a DataRow by a column name
        ' it lacks throws, so the table must always carry them.
        e.Value_XA_DataBeginAddress.Text = rElable("XA_DataBeginAddress")
        e.Value_XA_DataEndAddress.Text = rElable("XA_DataEndAddress")
        e.Value_XA_SetupBeginAddress.Text = rElable("XA_SetupBeginAddress")
        e.Value_XA_HeaderBeginAddress.Text = rElable("XA_HeaderBeginAddress")


        ' The size address is considered only when the begin address exists. Without a begin
        ' column, both boxes are disabled even if a size column is present. The disabled boxes
        ' keep whatever text they already had.
        If rElable.Table.Columns.Contains("XA_ChannelInfoBeginAddress") Then
            e.Value_XA_ChannelInfoBeginAddress.Text = rElable("XA_ChannelInfoBeginAddress")
            e.Value_XA_ChannelInfoBeginAddress.Enabled = True
            If rElable.Table.Columns.Contains("XA_ChannelInfoSizeAddress") Then
                e.Value_XA_ChannelInfoSizeAddress.Text = rElable("XA_ChannelInfoSizeAddress")
                e.Value_XA_ChannelInfoSizeAddress.Enabled = True
            Else
                e.Value_XA_ChannelInfoSizeAddress.Enabled = False
            End If


        Else
            e.Value_XA_ChannelInfoBeginAddress.Enabled = False
            e.Value_XA_ChannelInfoSizeAddress.Enabled = False
        End If


        ' Like the data and setup addresses above, these three columns are read without a check
        ' and must exist.
        e.Value_XA_StopLoggerReqAddress.Text = rElable("XA_StopLoggerReqAddress")
        e.Value_XA_LoggerRunAddress.Text = rElable("XA_LoggerRunAddress")
        e.Value_XA_ClearLoggerDataReqAddress.Text = rElable("XA_ClearLoggerDataReqAddress")

        ' Same optional-column pattern as AvailableBytes, with 1000 shown when the column is
        ' absent.
        If (ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDatalogger").Columns.Contains("ClearTimeOutSec")) = True Then
            e.Value_ClearTimeOutSec.Text = rElable("ClearTimeOutSec")
            e.Value_ClearTimeOutSec.Enabled = True
        Else
            e.Value_ClearTimeOutSec.Text = "1000"
            e.Value_ClearTimeOutSec.Enabled = False
        End If
        ' Optional without a default: when the column is missing, the box is only disabled and its
        ' previous text stays.
        If rElable.Table.Columns.Contains("XA_SpeedChannelAddress") Then
            e.Value_XA_SpeedChannelAddress.Text = rElable("XA_SpeedChannelAddress")
            e.Value_XA_SpeedChannelAddress.Enabled = True

        Else
            e.Value_XA_SpeedChannelAddress.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Builds the oscilloscope tab only when TabOscilloscope exists and has rows. In every other
    ''' case it removes the page held in ScriptTab, if one is set, from MainTabs. A new page is
    ''' assigned to ScriptTab on each successful call.
    ''' </summary>
    Public Sub RefreshOscilloscopeTab()
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("TabOscilloscope") Then
            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabOscilloscope").Rows.Count > 0 Then
                ' Built once per call: two localized texts joined by a blank line. It becomes the
                ' tooltip of the Value cell on each CHANNEL row.
                Dim TempString As String = Gestione_ToolTip(IxdeLio.Generico.SharedVars.ApplicationMenu, IxdeLio.Generico.SharedVars.CommonMenu, IxdeLio.Generico.SharedVars.Extern_LinguaSel, "ADDRESS_COMMON", Nothing) & vbCrLf & vbCrLf & Gestione_ToolTip(IxdeLio.Generico.SharedVars.ApplicationMenu, IxdeLio.Generico.SharedVars.CommonMenu, IxdeLio.Generico.SharedVars.Extern_LinguaSel, "XA_TOOLTIP", Nothing)

                Dim SpecialFunctionControl As IxdeLio.SpecialFunctionControl
                SpecialFunctionControl = New IxdeLio.SpecialFunctionControl()
                SpecialFunctionControl.DatabaseTableName = "TabOscilloscope"
                SpecialFunctionControl.Dock = System.Windows.Forms.DockStyle.Fill
                ' Kept disabled while the grid is filled and the tab is attached, and enabled only
                ' as the last step.
                SpecialFunctionControl.Enabled = False
                Dim oldStat2 As Boolean
                ' ExchangeFillingControlsFlag returns the previous value, which is handed back once the tab
                ' is in place so the flag ends as it started.
                oldStat2 = ExchangeFillingControlsFlag(True)

                Dim wTABLE As DataTable
                ' The grid is filled cell by cell from a copy rather than bound. Edits in the grid
                ' therefore do not reach TabOscilloscope through this code.
                wTABLE = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabOscilloscope").Copy
                SpecialFunctionControl.SpecialFunctionDataGrid.Rows.Clear()
                ' Adds all rows in one call, so grid row xTemp always corresponds to table row
                ' xTemp. The count is above zero because of the Rows.Count check above.
                SpecialFunctionControl.SpecialFunctionDataGrid.Rows.Add(wTABLE.Rows.Count)
                Dim xTemp As Integer
                For xTemp = 0 To wTABLE.Rows.Count - 1
                    Dim rows As DataRow
                    rows = wTABLE.Rows(xTemp)
                    Dim Stringtext As String
                    ' Each column is optional. A missing column leaves its cell empty. Note that
                    ' the table's Name column feeds the grid's ValueName cell.
                    If wTABLE.Columns.Contains("ID") Then
                        SpecialFunctionControl.SpecialFunctionDataGrid.Rows(xTemp).Cells("ID").Value = rows("ID")
                    End If
                    If wTABLE.Columns.Contains("Name") Then
                        SpecialFunctionControl.SpecialFunctionDataGrid.Rows(xTemp).Cells("ValueName").Value = rows("Name")
                    End If
                    ' The description column is picked by language number. For example,
                    ' extern_Selected_Language = 2 gives Str(2) = " 2", which Trim turns into "2",
                    ' so the column read is "DescL2". With no such column, Description stays
                    ' empty.
                    Stringtext = "DescL" & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language))

                    If wTABLE.Columns.Contains(Stringtext) Then
                        SpecialFunctionControl.SpecialFunctionDataGrid.Rows(xTemp).Cells("Description").Value = rows(Stringtext)
                    End If
                    If wTABLE.Columns.Contains("Format") Then
                        SpecialFunctionControl.SpecialFunctionDataGrid.Rows(xTemp).Cells("Format").Value = rows("Format")
                    End If
                    If wTABLE.Columns.Contains("Value") Then
                        SpecialFunctionControl.SpecialFunctionDataGrid.Rows(xTemp).Cells("Value").Value = rows("Value")
                    End If
                    ' check indirizzo
                    If wTABLE.Columns.Contains("Type") Then
                        SpecialFunctionControl.SpecialFunctionDataGrid.Rows(xTemp).Cells("Type").Value = rows("Type")
                        ' Only rows whose Type is exactly "CHANNEL" get the tooltip and the
                        ' address check. Their Value text goes to IndirizzoLegale, and the cell
                        ' turns red when it returns False and white otherwise.
                        If Convert.ToString(rows("Type")) = "CHANNEL" Then
                            SpecialFunctionControl.SpecialFunctionDataGrid.Rows(xTemp).Cells("Value").ToolTipText = TempString
                            Dim currentvalue As String
                            currentvalue = Convert.ToString(rows("Value"))
                            Dim TempDescr As String = ""
                            If Not ActiveDevice.CurrentDevice.IndirizzoLegale(currentvalue, False, True, False, False, False, TempDescr) Then
                                SpecialFunctionControl.SpecialFunctionDataGrid.Rows(xTemp).Cells("Value").Style.BackColor = System.Drawing.Color.Red
                            Else
                                SpecialFunctionControl.SpecialFunctionDataGrid.Rows(xTemp).Cells("Value").Style.BackColor = System.Drawing.Color.White
                            End If

                        End If
                    End If

                Next xTemp
                EditorStartup.CurrentDescriptor.ScriptTab = New TabPage
                EditorStartup.CurrentDescriptor.ScriptTab.BackColor = System.Drawing.Color.White
                ' The tab caption is a localized menu entry looked up under frmDeviceEditor /
                ' TAB_OSCILLOSCOPE.
                EditorStartup.CurrentDescriptor.ScriptTab.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "TAB_OSCILLOSCOPE", Nothing)
                EditorStartup.CurrentDescriptor.ScriptTab.Controls.Add(SpecialFunctionControl)
                EditorStartup.CurrentDescriptor.MainTabs.TabPages.Add(EditorStartup.CurrentDescriptor.ScriptTab)

                ' Restores the flag value saved before filling. The value returned here is not
                ' used afterwards.
                oldStat2 = ExchangeFillingControlsFlag(oldStat2)
                SpecialFunctionControl.Enabled = True
            Else
                ' The page is removed from MainTabs, but ScriptTab keeps its reference.
                If EditorStartup.CurrentDescriptor.ScriptTab IsNot Nothing Then
                    ' qui è da rimuovere se esistente
                    EditorStartup.CurrentDescriptor.MainTabs.TabPages.Remove(EditorStartup.CurrentDescriptor.ScriptTab)
                End If
            End If
        Else
            If EditorStartup.CurrentDescriptor.ScriptTab IsNot Nothing Then
                ' qui è da rimuovere se esistente
                EditorStartup.CurrentDescriptor.MainTabs.TabPages.Remove(EditorStartup.CurrentDescriptor.ScriptTab)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Creates TabDownloadAddresses with its eight columns when the device lacks it, then
    ''' normalizes IDs and shows the table in a new tab bound through a BindingSource. The tab is
    ''' added while the filling flag is True. The binding, the bound flag and the record read all
    ''' happen after the flag is restored.
    ''' </summary>
    Public Sub ShowMemoryDownloadTab()
        If Not ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("TabDownloadAddresses") Then
            With ActiveDevice.CurrentDevice.DeviceDataSet
                Dim TabDownloadAddresses As DataTable

                TabDownloadAddresses = .Tables.Add("TabDownloadAddresses")
                TabDownloadAddresses.Columns.Add(AggiungiCampo("ID", 4, Nothing))
                TabDownloadAddresses.Columns.Add(AggiungiCampo("Description", 10, Nothing))
                TabDownloadAddresses.Columns.Add(AggiungiCampo("Type", 10, Nothing))
                TabDownloadAddresses.Columns.Add(AggiungiCampo("Size", 4, Nothing))
                TabDownloadAddresses.Columns.Add(AggiungiCampo("Comparison", 1, Nothing))
                TabDownloadAddresses.Columns.Add(AggiungiCampo("ASCII", 3, Nothing))
                TabDownloadAddresses.Columns.Add(AggiungiCampo("MaxDownloadBuffer", 4, Nothing))
                TabDownloadAddresses.Columns.Add(AggiungiCampo("XA_StartAddress", 10, Nothing))

            End With
        End If
        ' Runs on both new and existing tables. On a freshly created table there are no rows, so
        ' it changes nothing.
        RenumberDownloadAddressIds()
        Dim MemoryDownloadControl As New IxdeLio.MemoryDownloadControl
        MemoryDownloadControl.Dock = System.Windows.Forms.DockStyle.Fill
        MemoryDownloadControl.Enabled = False
        Dim oldStat2 As Boolean
        oldStat2 = ExchangeFillingControlsFlag(True)
        EditorStartup.CurrentDescriptor.MemoryDownloadTab = New TabPage
        EditorStartup.CurrentDescriptor.MemoryDownloadTab.BackColor = System.Drawing.Color.White
        EditorStartup.CurrentDescriptor.MemoryDownloadTab.Text = VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "TAB_MEMORYDOWNLOAD", Nothing)
        EditorStartup.CurrentDescriptor.MemoryDownloadTab.Controls.Add(MemoryDownloadControl)
        EditorStartup.CurrentDescriptor.MainTabs.TabPages.Add(EditorStartup.CurrentDescriptor.MemoryDownloadTab)
        oldStat2 = ExchangeFillingControlsFlag(oldStat2)

        ' A fresh BindingSource is made on each call and stored in the descriptor. The navigator
        ' reads it back from the descriptor, so both share one source.
        Dim NewBindingSource As New BindingSource()
        NewBindingSource.DataSource = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDownloadAddresses")
        EditorStartup.CurrentDescriptor.SetMemoryDownloadSource(NewBindingSource)
        MemoryDownloadControl.MemoryDownloadNavigator.BindingSource = EditorStartup.CurrentDescriptor.GetMemoryDownloadSource()
        MemoryDownloadControl.MemoryDownloadNavigator.Refresh()
        ControlRegistry.EditorFlagMemoryDownloadBound = True


        ' Runs only after the navigator has its BindingSource and EditorFlagMemoryDownloadBound is
        ' True.
        MemoryDownloadControl.LeggiValoriRecordMemoryDownload()


        MemoryDownloadControl.Enabled = True
    End Sub
    ''' <summary>
    ''' Sets each row's ID to its position in Rows. Deleted rows still occupy a position, so they
    ''' leave gaps. For example, rows with IDs 5, deleted, 9 become 0, deleted, 2. The RowState
    ''' check is required because reading a field of a deleted row throws. Each changed ID sets both
    ''' change flags and adds one more "TabDownloadAddresses  ID" line to
    ''' ModificaInizialeContenuto_string.
    ''' </summary>
    Public Sub RenumberDownloadAddressIds()
        Dim q As Integer
        For q = 0 To ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDownloadAddresses").Rows.Count - 1

            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDownloadAddresses").Rows(q).RowState <> DataRowState.Deleted Then
                If CType(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDownloadAddresses").Rows(q)("ID"), Integer) <> q Then
                    ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDownloadAddresses").Rows(q)("ID") = q
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                    ActiveDevice.CurrentDevice.ModificaInizialeContenuto = True
                    ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string = ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string & vbCrLf & "TabDownloadAddresses  ID"
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Works in two passes that use the same NotSet filter. The second pass's counter therefore
    ''' lines up index by index with the records built in the first pass. If no column qualifies,
    ''' LoadUserSettings still receives an empty array.
    ''' </summary>
    Public Sub ApplyDataGridColumnWidths(e As String, m As DataGridView)
        Dim TabAdrStruct(-1) As ControlRegistry.ConfigRecord
        Dim TabAdrStructCount As Integer = -1
        For Each col As DataGridViewColumn In m.Columns
            If col.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet Then
                Dim keyname As String
                keyname = e & "." & col.Name
                TabAdrStructCount = TabAdrStructCount + 1
                ' Grows the array by one element per qualifying column, keeping the entries
                ' already set.
                ReDim Preserve TabAdrStruct(TabAdrStructCount)
                TabAdrStruct(TabAdrStructCount).Title = keyname
                TabAdrStruct(TabAdrStructCount).Unit = "ColumnSize"

            End If
        Next
        LoadUserSettings(TabAdrStruct)
        Dim xmax As Integer

        TabAdrStructCount = -1
        For Each col As DataGridViewColumn In m.Columns
            If col.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet Then
                TabAdrStructCount = TabAdrStructCount + 1
                ' A record left with IsEnabled False gets a default width: 70 for the five narrow
                ' columns listed, 300 for Open and 200 for any other.
                If TabAdrStruct(TabAdrStructCount).IsEnabled = False Then

                    Select Case col.Name
                        Case "TabAdr", "NByte", "Address", "Exportable", "Oscilloscope"
                            xmax = 70
                        Case "Open"
                            xmax = 300
                        Case Else
                            xmax = 200
                    End Select
                Else
                    ' Val reads the leading number of the stored text. For example, "150" gives
                    ' 150, while "abc" or "" gives 0, which fails the range test below and leaves
                    ' the column width unchanged.
                    xmax = Val(TabAdrStruct(TabAdrStructCount).Comment)
                End If

                ' Only widths from 1 to 9999 are applied.
                If xmax > 0 And xmax < 10000 Then
                    Try
                        col.Width = xmax
                    Catch ex As Exception
                        ' A rejected width is logged and the column keeps its current width, so
                        ' one bad entry does not stop the remaining columns.
                        SuperDebugPrintError(ex.Message)
                    End Try


                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same result as ApplyDataGridColumnWidths for a SuperGridControl, with two differences. It
    ''' returns before LoadUserSettings when no column qualifies. It matches records by Title and
    ''' Unit instead of by position.
    ''' </summary>
    Public Sub ApplySuperGridColumnWidths(e As String, m As SuperGridControl)
        Dim TabAdrStruct(-1) As ControlRegistry.ConfigRecord
        Dim TabAdrStructCount As Integer = -1
        ' The array is pre-sized to the total column count, filled from index 0, then trimmed to
        ' the filled count. For example, columns A (NotSet), B (Fill) and C (NotSet) give three
        ' slots and keys e.A and e.C, and the array is trimmed to two.
        Array.Resize(TabAdrStruct, m.PrimaryGrid.Columns.Count)
        For Each col As GridColumn In m.PrimaryGrid.Columns
            If col.AutoSizeMode = ColumnAutoSizeMode.NotSet Then
                Dim keyname As String
                keyname = e & "." & col.Name

                TabAdrStructCount = TabAdrStructCount + 1
                TabAdrStruct(TabAdrStructCount).Title = keyname
                TabAdrStruct(TabAdrStructCount).Unit = "ColumnSize"

            End If
        Next
        If TabAdrStructCount < 0 Then Exit Sub
        Array.Resize(TabAdrStruct, TabAdrStructCount + 1)
        LoadUserSettings(TabAdrStruct)

        Dim xmax As Integer
        For Each col As GridColumn In m.PrimaryGrid.Columns
            If col.AutoSizeMode = ColumnAutoSizeMode.NotSet Then
                Dim keyname As String
                keyname = e & "." & col.Name
                ' The key is rebuilt from the column name. Exit For stops at the first record with
                ' the same key, so a duplicate column name reuses that record.
                For Each tstruct As ControlRegistry.ConfigRecord In TabAdrStruct
                    If tstruct.Title = keyname And tstruct.Unit = "ColumnSize" Then
                        If Not tstruct.IsEnabled Then

                            Select Case col.Name

                                Case "TabAdr", "NByte", "Address", "Exportable", "Oscilloscope"
                                    xmax = 70
                                Case "Open"
                                    xmax = 300
                                Case Else
                                    xmax = 200
                            End Select
                        Else
                            xmax = Val(tstruct.Comment)
                        End If

                        If xmax > 0 And xmax < 10000 Then
                            Try
                                col.Width = xmax
                            Catch ex As Exception
                                SuperDebugPrintError(ex.Message)
                            End Try

                        End If
                        Exit For
                    End If
                Next


            End If
        Next
    End Sub
    ''' <summary>
    ''' Writes each NotSet column's current width as text under the same key and Unit that the Apply
    ''' routines read. Str(150) is " 150" and Trim turns it into "150", which Val later reads back
    ''' as 150.
    ''' </summary>
    Public Sub SaveDataGridColumnWidths(e As String, m As DataGridView)
        Dim TabAdrStruct(-1) As ControlRegistry.ConfigRecord
        Dim TabAdrStructCount As Integer = -1
        For Each col As DataGridViewColumn In m.Columns
            If col.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet Then
                Dim keyname As String
                keyname = e & "." & col.Name

                TabAdrStructCount = TabAdrStructCount + 1
                ReDim Preserve TabAdrStruct(TabAdrStructCount)
                TabAdrStruct(TabAdrStructCount).Title = keyname
                TabAdrStruct(TabAdrStructCount).Unit = "ColumnSize"
                TabAdrStruct(TabAdrStructCount).Comment = Trim(Str(col.Width))
            End If
        Next
        ' All qualifying columns are passed at once. A grid with none passes an empty array.
        SyncUserSettings(TabAdrStruct)

    End Sub

End Module
End Namespace
#Enable Warning BC42105, BC42106, BC42107, BC42322, BC42016
