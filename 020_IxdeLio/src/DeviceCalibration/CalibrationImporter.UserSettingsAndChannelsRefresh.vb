' Saves editor grid column widths as per-user settings records and rebuilds the channel, virtual
' channel and limits panels for the current device. StoreColumnWidths turns columns into
' ConfigRecord entries and hands them to SyncUserSettings. SyncUserSettings makes sure the user's
' profile database exists, reads stored values with Carica_NSettaggi and writes them with
' Salva_Settaggi. LoadUserSettings reads from the same store, matching results to records by
' position. Each Refresh method reaches its controls through ControlRegistry getters, and
' RefreshCalibrations is what registers the channels control they use. Binding gives each
' navigator and grid a new BindingSource over a device table's DefaultView.
Imports System.IO
Imports LandaVik.Folders
Imports RemoteDeviceManagementInterface
Imports IxneLor.CommonUIModule
Imports Remotable32AgentInterface
Imports IxdeLio
Imports IxdeLio.Generico.SharedVars
Imports DeviceContext
Imports DeviceEditorControlRegistry
Imports DeviceEditorHost

Namespace DeviceCalibration
Partial Module CalibrationImporter

    ''' <summary>
    ''' Builds one record per column, keyed by form and column name. For example, form "Main" with
    ''' column "Gain" at width 80 gives Title "Main.Gain", Unit "ColumnSize" and Comment "80". Trim
    ''' removes the leading space that Str puts before positive numbers.
    ''' </summary>
    Public Sub StoreColumnWidths(ByVal pFormName As String, ByVal pOwnerGrid As DevComponents.DotNetBar.SuperGrid.SuperGridControl)

        Dim MySettingsDataArr() As ControlRegistry.ConfigRecord
        ' Creates an empty array rather than leaving it Nothing.
        ReDim Preserve MySettingsDataArr(-1)
        Dim Indice As Int32
        Dim NomeSettaggio As String

        'Reset Counter
        Indice = -1

        ' Allocates a slot for every column up front. Indice is the last filled slot, so Indice +
        ' 1 is the number of records kept so far.
        ReDim Preserve MySettingsDataArr(pOwnerGrid.PrimaryGrid.Columns.Count - 1)

        For Each mGridColumns As DevComponents.DotNetBar.SuperGrid.GridColumn In pOwnerGrid.PrimaryGrid.Columns

            ' Only columns with no auto-size mode are stored, because auto-sized columns get their
            ' width from the grid.
            If mGridColumns.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.NotSet Then

                'fill with last column values
                NomeSettaggio = pFormName & "." & mGridColumns.Name

                Indice = Indice + 1
                MySettingsDataArr(Indice).Title = NomeSettaggio
                MySettingsDataArr(Indice).Unit = "ColumnSize"
                MySettingsDataArr(Indice).Comment = Microsoft.VisualBasic.Trim(Str(mGridColumns.Width))

            End If


        Next

        ' When no column qualified, nothing is saved and the user store is not touched.
        If Indice < 0 Then Exit Sub

        ' Drops the unused trailing slots. For example, 5 columns of which 3 are NotSet leave an
        ' array of 3 records.
        ReDim Preserve MySettingsDataArr(Indice)

        SyncUserSettings(MySettingsDataArr)


    End Sub

    ''' <summary>
    ''' Fills Comment and IsEnabled of each record from the user's settings store. The request list
    ''' is built in the same order as pArr, so result i belongs to record i.
    ''' </summary>
    Private Sub LoadUserSettings(ByRef pArr() As ControlRegistry.ConfigRecord)
        Dim _FileNameDataDB As String
        Dim ElencoSettaggi As List(Of Tuple(Of String, Boolean))

        ' With a blank user name there is no store to read, and the records keep their current
        ' values.
        If Microsoft.VisualBasic.Trim(SharedVars.extern_UserName) = "" Then Exit Sub

        _FileNameDataDB = Microsoft.VisualBasic.Trim(UCase(LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\" & SharedVars.extern_UserName & ".USR\" & SharedVars.extern_UserName & ".PDBX"))

        If File.Exists(_FileNameDataDB) = True Then
            ' A zero-length database file is deleted so the existence check below skips loading.
            ' If the delete fails, the error is only logged and loading still goes ahead.
            If FileSystem.FileLen(_FileNameDataDB) = 0 Then
                Try
                    System.IO.File.Delete(_FileNameDataDB)
                Catch ex As Exception
                    GallaNor.CommonModuleAC.SuperDebugPrintError(ex.Message)
                End Try
            End If
        End If

        If File.Exists(_FileNameDataDB) = True Then
            Dim lista_settaggi As New List(Of Tuple(Of String, String))

            For i = 0 To UBound(pArr)
                Dim mTuple As New Tuple(Of String, String)(pArr(i).Title, pArr(i).Unit)
                lista_settaggi.Add(mTuple)
            Next
            ElencoSettaggi = SharedVars.JalvaNoObj.Carica_NSettaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, lista_settaggi)
            For i = 0 To UBound(pArr)
                Dim tmp_out_String As Tuple(Of String, Boolean) = ElencoSettaggi.Item(i)
                pArr(i).Comment = tmp_out_String.Item1
                pArr(i).IsEnabled = tmp_out_String.Item2
            Next
        End If
    End Sub

    ''' <summary>
    ''' For each record, the enabled flag comes from the store. When a record is enabled and the
    ''' stored text differs from its Comment, the stored text replaces Comment and is saved again. A
    ''' record that is not enabled is saved with its own Comment.
    ''' </summary>
    Private Sub SyncUserSettings(ByRef pArr() As ControlRegistry.ConfigRecord)
        'to save

        Dim _FileNameDataDB As String
        Dim ElencoSettaggi As List(Of Tuple(Of String, Boolean))

        If Microsoft.VisualBasic.Trim(SharedVars.extern_UserName) = "" Then Exit Sub

        ' Gets the database path from ProfileModule, whereas LoadUserSettings builds its path from
        ' the data directory.
        _FileNameDataDB = LandaVik.ProfileModule.GetNameProfileDatabase(SharedVars.extern_UserName)

        If File.Exists(_FileNameDataDB) = True Then
            If FileSystem.FileLen(_FileNameDataDB) = 0 Then
                Try
                    System.IO.File.Delete(_FileNameDataDB)
                Catch ex As Exception
                    GallaNor.CommonModuleAC.SuperDebugPrintError(ex.Message)
                End Try
            End If
        End If

        ' A missing store is created by copying the template database, overwriting any existing
        ' file. If there is no template, the method returns without saving.
        If System.IO.File.Exists(_FileNameDataDB) = False Then
            If System.IO.File.Exists(LandaVik.ProfileModule.GetXMLProfileSettingsTemplateDatabaseName()) = True Then
                My.Computer.FileSystem.CopyFile(LandaVik.ProfileModule.GetXMLProfileSettingsTemplateDatabaseName(), _FileNameDataDB, True)
            Else
                Exit Sub
            End If
        End If

        Dim lista_settaggi As New List(Of Tuple(Of String, String))
        For i = 0 To UBound(pArr)
            Dim mTuple As New Tuple(Of String, String)(pArr(i).Title, pArr(i).Unit)
            lista_settaggi.Add(mTuple)
        Next


        ' The result list is parallel to lista_settaggi, so indexing by i relies on
        ' Carica_NSettaggi returning at least one entry per record.
        ElencoSettaggi = SharedVars.JalvaNoObj.Carica_NSettaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, lista_settaggi)
        For i = 0 To UBound(pArr)
            pArr(i).IsEnabled = ElencoSettaggi.Item(i).Item2
        Next

        For i = 0 To UBound(pArr)
            If pArr(i).IsEnabled Then

                If ElencoSettaggi.Item(i).Item1 <> pArr(i).Comment Then
                    pArr(i).Comment = ElencoSettaggi.Item(i).Item1
                    SharedVars.JalvaNoObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, pArr(i).Title, pArr(i).Unit, pArr(i).Comment, pArr(i).IsEnabled, False)
                End If

            Else
                'salva record
                Dim NonUsato As Boolean
                ' NonUsato is never assigned, so these records are saved with the flag set to
                ' False.
                SharedVars.JalvaNoObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, pArr(i).Title, pArr(i).Unit, pArr(i).Comment, NonUsato, False)

            End If

        Next

    End Sub

#Region "Channels"

    ''' <summary>
    ''' Each call creates a new ChannelsControl, registers it, docks it to fill the descriptor's
    ''' channels panel and then sets up the picker bar.
    ''' </summary>
    Public Sub RefreshCalibrations()

        ControlRegistry.SetChannels(New ChannelsControl With {.Dock = DockStyle.Fill})
        EditorStartup.CurrentDescriptor.Channels_Sfondo.Controls.Add(ControlRegistry.GetChannels())
        ControlRegistry.GetChannels().ChannelsNavigator.Visible = True

        ' Whether the hidden pickers group is shown depends on HasDataloggerTable().
        ControlRegistry.GetChannels().ChannelsBar.ChangeGroup(CHANNELS_PICKERS.HIDDEN_PICKERS, Nothing, HasDataloggerTable(), Nothing)

        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(CHANNELS_PICKERS.ADD_PICKER, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ' Both state arguments of the devices picker come from the same device property.
        ControlRegistry.GetChannels().ChannelsBar.ChangeItem(CHANNELS_PICKERS.DEVICES_PICKER, Nothing, Nothing, Nothing, ActiveDevice.CurrentDevice.Device_da_editare_compatibile_ASAP_3, ActiveDevice.CurrentDevice.Device_da_editare_compatibile_ASAP_3, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        ControlRegistry.GetChannels().ChannelsBar.ChangeGroup(CHANNELS_PICKERS.HIDDEN_EXECUTIONLIST_PICKER, Nothing, True, Nothing)
        ControlRegistry.GetChannels().ChannelsBar.ChangeGroup(CHANNELS_PICKERS.HIDDEN_EXECUTIONNONLIST_PICKERS, Nothing, True, Nothing)


        'setup A2L or Elf Picker visibility
        If ActiveDevice.CurrentDevice.ElfOriented = True Then
            ' The virtual picker type selection gets True in this argument for Elf-oriented
            ' devices and False for all others.
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(CHANNELS_PICKERS.VIRTUAL_PICKERS_TYPE_SELECTION, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        Else
            ControlRegistry.GetChannels().ChannelsBar.ChangeItem(CHANNELS_PICKERS.VIRTUAL_PICKERS_TYPE_SELECTION, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Details load only when the bound view has rows. EditorFlagUpdatingRows is True just for that load and
    ''' is always reset after it.
    ''' </summary>
    Public Sub RefreshChannels()

        ' Binding must run before the count check below, because that check reads the
        ' BindingSource that BindChannelsData assigns to the navigator.
        SetNavigatorTooltips(ControlRegistry.GetChannels().ChannelsNavigator)

        BindChannelsData()
        RefreshChannelsGroups()

        ' The flag is raised only around the detail load, so handlers can tell these programmatic
        ' row changes apart from user edits.
        ControlRegistry.EditorFlagUpdatingRows = True

        If ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Count > 0 Then LoadChannelDetails()

        ControlRegistry.EditorFlagUpdatingRows = False

    End Sub

    ''' <summary>
    ''' Creates a new BindingSource over the Channels table's DefaultView on every call and stores
    ''' it in the descriptor. The navigator and the CHANNELS_ALL grid both read that stored source
    ''' back.
    ''' </summary>
    Public Sub BindChannelsData()


        Dim CHANNELS_VIEW As DataView = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").DefaultView
        '	DONT SHARE BINDING SOURCE BEETWEEN PICKER AND GRID (LostFocus Of Grid, Reset BindingSource) !!!

        Dim myBindingSourcePickerChannels As New BindingSource
        myBindingSourcePickerChannels.DataSource = CHANNELS_VIEW
        EditorStartup.CurrentDescriptor.SetChannelsSource(myBindingSourcePickerChannels)

        ControlRegistry.GetChannels().ChannelsNavigator.BindingSource = EditorStartup.CurrentDescriptor.GetChannelsSource()

        ControlRegistry.GetChannels().ChannelsNavigator.Enabled = True

        BindSuperGrid(ControlRegistry.GetChannels().CHANNELS_ALL, EditorStartup.CurrentDescriptor.GetChannelsSource())

        ' The column sort is reset after binding so the grid opens in the view's row order.
        ResetSuperGridColumnSort(ControlRegistry.GetChannels().CHANNELS_ALL)

        ' Marks the channels table as bound for code that checks ControlRegistry flags.
        ControlRegistry.EditorFlagChannelsBound = True

    End Sub

#End Region

#Region "Virtual Channels"

    ''' <summary>
    ''' Does nothing when the device data set has no VirtualChannels table. It also changes the
    ''' channels bar, so a channels control must already be registered.
    ''' </summary>
    Public Sub RefreshSignals()

        If Not (ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("VirtualChannels")) Then Exit Sub

        ControlRegistry.SetVirtualChannels(New VirtualChannelsControl With {.Dock = DockStyle.Fill})
        EditorStartup.CurrentDescriptor.VirtualChannels_Sfondo.Controls.Add(ControlRegistry.GetVirtualChannels())
        ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator.Visible = True

        ControlRegistry.GetVirtualChannels().VirtualChannelsBar.ChangeGroup(VirtualChannels_Pickers.HIDDEN_VIRTUAL_PICKERS, Nothing, True, Nothing)
        ControlRegistry.GetChannels().ChannelsBar.ChangeGroup(CHANNELS_PICKERS.HIDDEN_EXECUTIONNONLIST_PICKERS, Nothing, True, Nothing)

    End Sub

    Public Sub RefreshVirtualChannels()

        If Not (ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("VirtualChannels")) Then Exit Sub

        ' Settings are loaded before binding the virtual channels view.
        Settings_Load_Virtual_Channels()
        BindVirtualChannelsData()

        ControlRegistry.EditorFlagUpdatingRows = True

        ' Details are shown only when the bound view has at least one row.
        If ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator.BindingSource.List.Count > 0 Then ShowVirtualChannelDetails()

        ControlRegistry.EditorFlagUpdatingRows = False

    End Sub

    ''' <summary>
    ''' Works like BindChannelsData, but stores its BindingSource in the descriptor's IdList slot,
    ''' which both the navigator and VIRTUALCHANNELS_ALL then use.
    ''' </summary>
    Public Sub BindVirtualChannelsData()

        Dim VIRTUALCHANNELS_VIEW As DataView = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels").DefaultView
        '	DONT SHARE BINDING SOURCE BEETWEEN PICKER AND GRID (LostFocus Of Grid, Reset BindingSource) !!!

        Dim myBindingSourcePickerVirtualChannels As New BindingSource
        myBindingSourcePickerVirtualChannels.DataSource = VIRTUALCHANNELS_VIEW
        EditorStartup.CurrentDescriptor.SetIdListBindingSource(myBindingSourcePickerVirtualChannels)


        ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator.BindingSource = EditorStartup.CurrentDescriptor.GetIdListBindingSource()
        ' Navigator tooltips are set here after binding, whereas RefreshChannels sets them before
        ' binding.
        SetNavigatorTooltips(ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator)
        ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator.Enabled = True


        BindSuperGrid(ControlRegistry.GetVirtualChannels().VIRTUALCHANNELS_ALL, EditorStartup.CurrentDescriptor.GetIdListBindingSource())

        ResetSuperGridColumnSort(ControlRegistry.GetVirtualChannels().VIRTUALCHANNELS_ALL)

        ControlRegistry.EditorFlagVirtualChannelsBound = True

    End Sub
#End Region

#Region "Limits"
    ''' <summary>
    ''' Registers a new LimitsControl and adds it to the descriptor's limits panel. Docking to fill
    ''' is applied after the control has been added.
    ''' </summary>
    Public Sub AddLimitsPanel()

        ControlRegistry.SetLimits(New LimitsControl)

        EditorStartup.CurrentDescriptor.Limits_Sfondo.Controls.Add(ControlRegistry.GetLimits())
        SetNavigatorTooltips(ControlRegistry.GetLimits().Limits_Navigator)

        ControlRegistry.GetLimits().Dock = DockStyle.Fill

    End Sub

#End Region

End Module
End Namespace
