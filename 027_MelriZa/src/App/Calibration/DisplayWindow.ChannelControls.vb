' Adds new display controls to a calibration window, choosing what to build from the numeric kind
' b. Most kinds open FrmDeviceChannel modally. The dialog reads its options from, and leaves its
' results in, AppState.DisplayState.Settings and PageRecords; the code then builds one
' CtrlWinClass per chosen record. Each new control is wrapped between PushUndoState and
' PushRedoState, added to ControlCache under its ID, created, placed and marked Selected. The
' shared cursor _contextX/_contextY, snapped to the grid, gives each control its position and then
' advances past it. A single refresh sequence after the Select updates layout, device links,
' status, selection and logging, unless an early Return skips it.
Namespace App.Calibration
Partial Friend Class DisplayWindow


    ''' <summary>
    ''' b picks the kind of control, as noted on each Case. A Return inside a case skips the whole
    ''' refresh tail below, so a dialog that yields no device file (or, for 2, 4, 5 and 6, no
    ''' caption) leaves the window untouched.
    ''' </summary>
    Public Sub BuildChannelControls(ByVal b As Short)

        ' Of the four names filled by GetUpdatableFileNames, cc is the one handed to
        ' SaveDeviceInformation before each dialog opens.
        Dim cc, rcc As String
        Dim hcc, mcc As String

        ' Editors are disabled and the selection cleared and refreshed first, so the controls
        ' created below, each set Selected, make up the selection that the tail refreshes.
        DisableFreedomEditors(Nothing, Nothing, False)

        ClearSelection()

        RefreshSelection(3, False)

        ' The cursor is snapped to the grid before it becomes the first control's position, so
        ' every placement starts on a grid point.
        _contextX = AppState.DisplayState.FormStates(WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_X(_contextX)
        _contextY = AppState.DisplayState.FormStates(WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_Y(_contextY)

        ' Only cases 2, 4, 5 and 6 read oldposy back, when a column fills and the cursor jumps
        ' right; cases 103-105 reset _contextY to 0 and never wrap.
        Dim oldposy As Int32 = _contextY                     'Altrimenti, dopo il primo invio, al 2 ci sara un _contextY più alto e gli altri ci saranno sfalzati dopo

        cc = ""
        rcc = ""
        hcc = ""
        mcc = ""
        GetUpdatableFileNames(cc, rcc, hcc, mcc)

        ' Set True as soon as ShouldLogChannel accepts any new control; at the end it gates
        ' RequestLogUpdate together with the window's LogEnable.
        Dim oneobj As Boolean = False

        Dim myfontstyle As System.Drawing.FontStyle
        Select Case b
            ' No dialog here: a lone label titled "TEXT" is placed at the cursor with no device
            ' variable bound to it.
            Case 1       'Device Variable Label
                Dim nw As Integer = ControlConfiguration.CalibrationWindowLoader.NextControlId(WindowIndex)

                Dim AC As String = ControlConfiguration.CalibrationWindowLoader.BuildTimestampedId(WindowIndex, nw)
                ' The integer ID keys ControlCache, while the timestamped string from
                ' BuildTimestampedId keys the created control that TryGetControl looks up.
                Dim tmse As New VallaLin.CtrlWinClass With {.MyKeyInCollection = AC, .windowindex = WindowIndex, .ID = nw, .OrdineScritturaPerLogStoreEChart = nw, .tipo = b, .CustomTitleForeColor = AppState.DisplayState.TitleForeColor, .CustomTitleBackColor = AppState.DisplayState.OffsetY, .CustomValueForecolor = AppState.DisplayState.TimerInterval, .CustomValueBackcolor = AppState.DisplayState.RetryCount}

                myfontstyle = AppState.DisplayState.DisplayFont.Style
                Dim myfont As New Font(AppState.DisplayState.DisplayFont.Name, AppState.DisplayState.DisplayFont.Size, myfontstyle)
                tmse.ControlFont = myfont
                ' Unzoomed coordinates are the cursor scaled by DefaultPageRows for X and
                ' DefaultColumnCount for Y; with cursor (10, 20) and factors 2 and 3 the control
                ' gets (20, 60).
                tmse.ControlUnzoomedXPosition = _contextX * App.Devices.MdiController.DefaultPageRows
                tmse.ControlUnzoomedYPosition = _contextY * App.Devices.MdiController.DefaultColumnCount
                ' CtrlAggiornabile stays False while the undo snapshot is taken and becomes True
                ' just before the control is cached, so the snapshot and the live control differ
                ' in this flag.
                tmse.CtrlAggiornabile = False
                ' PushUndoState runs before the control is registered and PushRedoState after it
                ' is placed, so one undo step spans the whole insertion.
                PushUndoState(tmse)
                tmse.CustomTitle = "TEXT"
                tmse.SamplingType = LandaVik.LorneNex.SamplingTypes.OnChangeAndPeriodic

                tmse.CtrlAggiornabile = True
                AppState.DisplayState.ControlCache(WindowIndex).Add(tmse.ID, tmse)
                CreateControl(tmse)
                Dim created As Boolean = True
                Dim insidegroupyn As Boolean = False
                ' Placed at top level: -1 and a False insidegroupyn keep it out of any group.
                PlaceControl(created, tmse, -1, insidegroupyn, True, True, False)
                PushRedoState(tmse)
                tmse.Selected = True
                ' The count is refreshed after every insertion, so it already includes this
                ' control when the next one is built.
                CountUpdatableControls(WindowIndex)

            ' These three kinds share one multi-select channel dialog and differ only in
            ' LedOrGaugeOrCustomControlSize and, for the knob, in the tick computation.
            Case 2, 4, 5    '2 = Device Variable Single value
                '4 = Device Variable Bar
                '5 = Device Variable knob

                AppState.DisplayState.Settings.Message = CalibrationLoading.CalibrationLoader.SharedMessage
                ' The dialog is primed through Settings: SelectChannel True, table "Channels", and
                ' SingleSelection False so several channels can come back in PageRecords.
                AppState.DisplayState.Settings.Counter = CalibrationLoading.CalibrationLoader.SharedCounter
                AppState.DisplayState.Settings.FilterText = ""
                AppState.DisplayState.Settings.FilterIndex = 0
                StreamCopy.AppUtilities.SaveDeviceInformation(cc)

                AppState.DisplayState.Settings.SelectChannel = True
                AppState.DisplayState.Settings.CalibrationMode = False
                AppState.DisplayState.Settings.TableName = "Channels"
                AppState.DisplayState.Settings.SingleSelection = False
                AppState.DisplayState.Settings.ShowCurves = False

                ' Shrinking PageRecords to one reset entry drops records left by an earlier call;
                ' the loop below walks whatever the dialog leaves, from 0 to UBound.
                ReDim AppState.DisplayState.PageRecords(0)
                AppState.DisplayState.PageRecords(0).Reset()

                ' OpenDeviceChannelOnce is forced True only while the dialog is open and is
                ' restored right after, so callers see their own value again.
                Dim oldopenFormDeviceChannelOnce As Boolean = App.Devices.MdiController.OpenDeviceChannelOnce
                App.Devices.MdiController.OpenDeviceChannelOnce = True
                AppState.DisplayState.PendingCount = WindowIndex
                ' ShowDialog blocks, owned by frmMDI, until the user closes the dialog; everything
                ' after reads its results.
                My.Forms.FrmDeviceChannel.ShowDialog(My.Forms.frmMDI)
                App.Devices.MdiController.OpenDeviceChannelOnce = oldopenFormDeviceChannelOnce

                ' Both the device file and the first record's caption must be non-empty; VB's And
                ' evaluates both sides, which is harmless on two strings.
                If AppState.DisplayState.Settings.DeviceFileName <> "" And AppState.DisplayState.PageRecords(0).Caption <> "" Then

                    Dim origrpnm As String = ""

                    ' If SetCurrentDtb fails, no control is built but the method still falls
                    ' through to the refresh tail, unlike the Else Return below.
                    If AppState.DisplayState.FormStates(WindowIndex).SetCurrentDtb(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.RemoteDeviceManager, AppState.DisplayState.Settings.DeviceFileName, App.Devices.MdiController.DeviceXmlStore) Then
                        ' Colour settings are loaded from the device dataset once, before
                        ' ApplyTitleColors and ApplyValueColors run on each control.
                        ControlConfiguration.CalibrationWindowLoader.LoadColorSettings(AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset)
                        Dim devfound As Boolean
                        ' origrpnm, passed last, is read below: when non-empty it selects a
                        ' DevIDVAR entry for the address type and is stored on every control by
                        ' DbMisBasePuro_set.
                        TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(App.Devices.MdiController.RemoteAgent, App.Devices.MdiController.DeviceXmlStore, App.Devices.MdiController.ServerNodes(0).ECTCommObj, StreamCopy.AppUtilities.RecentItems, AppState.DisplayState.IsTooltipShown, devfound, True, True, AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted, AppState.DisplayState.Settings.DeviceFileName, origrpnm)

                        ' k holds the widest control in the current column; on a wrap it is added
                        ' to _contextX and reset to 0.
                        Dim k As Int32 = 0
                        For jghguh As Integer = 0 To UBound(AppState.DisplayState.PageRecords)
                            Dim nw As Integer = ControlConfiguration.CalibrationWindowLoader.NextControlId(WindowIndex)
                            Dim AC As String = ControlConfiguration.CalibrationWindowLoader.BuildTimestampedId(WindowIndex, nw)
                            ' AlignToDB is True only when PageCount is exactly 1.
                            Dim tmse As New VallaLin.CtrlWinClass With {.AlignToDB = If(AppState.DisplayState.PageCount = 1, True, False), .MyKeyInCollection = AC, .windowindex = WindowIndex, .ID = nw, .OrdineScritturaPerLogStoreEChart = nw, .tipo = b}

                            Select Case b
                                ' Bars get size 27 and knobs 300; a single value (2) keeps the
                                ' constructor's size.
                                Case 4   'bar
                                    tmse.LedOrGaugeOrCustomControlSize = 27
                                Case 5  'knob
                                    tmse.LedOrGaugeOrCustomControlSize = 300
                            End Select

                            tmse.CustomTitleForeColor = AppState.DisplayState.MaxRows
                            tmse.CustomTitleBackColor = AppState.DisplayState.MaxColumns
                            tmse.CustomValueForecolor = AppState.DisplayState.RowSpacing
                            tmse.CustomValueBackcolor = AppState.DisplayState.ColumnSpacing


                            Dim myfont As New Font(AppState.DisplayState.DisplayFont.Name, AppState.DisplayState.DisplayFont.Size, AppState.DisplayState.DisplayFont.Style)
                            tmse.ControlFont = myfont
                            tmse.ControlUnzoomedXPosition = _contextX * App.Devices.MdiController.DefaultPageRows
                            tmse.ControlUnzoomedYPosition = _contextY * App.Devices.MdiController.DefaultColumnCount
                            tmse.CtrlAggiornabile = False
                            ' Title and auxiliary text position 1 here; case 6 uses 0 for both.
                            tmse.CustomTitlePosition = 1
                            tmse.CustomAuxiliaryTextPosition = 1
                            PushUndoState(tmse)
                            Dim oo, ogo, o As String
                            oo = ""
                            ogo = ""
                            o = ""
                            ' The device file name is resolved into three strings that DbMis_set
                            ' stores on the control as they are.
                            App.Devices.MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM(AppState.DisplayState.Settings.DeviceFileName, oo, ogo, o)
                            tmse.DbMis_set(oo, ogo, o)
                            ' The record's Group fills both DtbChannelIndex and StaticTableIndex,
                            ' and its Caption becomes FactoryName.
                            tmse.DtbChannelIndex = AppState.DisplayState.PageRecords(jghguh).Group
                            tmse.VarAddressAndSize.VarSource.StaticTableIndex = AppState.DisplayState.PageRecords(jghguh).Group
                            tmse.VarAddressAndSize.VarSource.FactoryName = AppState.DisplayState.PageRecords(jghguh).Caption
                            tmse.DbMisBasePuro_set(origrpnm)
                            ' The address type is set only when a device name came back:
                            ' ElfAddress for an ELF-oriented device, else PhysicalAddress; with an
                            ' empty name it stays at its initial value.
                            If origrpnm <> "" Then
                                If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(origrpnm).ElfOriented Then
                                    tmse.VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.ElfAddress
                                Else
                                    tmse.VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.PhysicalAddress
                                End If
                            End If
                            ' Colours come from the device dataset loaded by SetCurrentDtb and
                            ' LoadColorSettings above.
                            ControlConfiguration.CalibrationWindowLoader.ApplyTitleColors(AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, tmse)
                            ControlConfiguration.CalibrationWindowLoader.ApplyValueColors(AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, tmse)
                            Form0A_Descriptor_ChannelsDevicesVariables_CorrToRealDevices(tmse)
                            ' Address resolution comes after the names, indexes and address type
                            ' are set, since it receives the whole control.
                            App.Devices.MdiController.ServerNodes(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(AppState.DisplayState.IsTooltipShown, tmse)
                            Dim dbApplied As Boolean
                            ' The False argument is passed through as given; dbApplied receives
                            ' the call's outcome.
                            ControlConfiguration.CalibrationWindowLoader.ApplyControlDatabaseValues(tmse, False, dbApplied)
                            ' Channel readouts sample Periodic, whereas the label in case 1 uses
                            ' OnChangeAndPeriodic.
                            tmse.SamplingType = LandaVik.LorneNex.SamplingTypes.Periodic
                            tmse.CtrlAggiornabile = True
                            AppState.DisplayState.ControlCache(WindowIndex).Add(tmse.ID, tmse)
                            ' Caching precedes CreateControl, and knob ticks are computed only
                            ' once the control exists.
                            CreateControl(tmse)
                            Select Case b
                                Case 5
                                    BitSequenceConversion.BitSequenceHelper.ComputeGaugeTicks(WindowIndex, tmse)
                            End Select
                            Dim created As Boolean = True
                            Dim insidegroupyn As Boolean = False
                            PlaceControl(created, tmse, -1, insidegroupyn, True, True, False)

                            Dim ctrlFound As Boolean
                            ' The control just placed is fetched by its key so that its real Width
                            ' and Height drive the cursor.
                            Dim mne As New System.Windows.Forms.Control
                            TryGetControl(tmse.MyKeyInCollection, ctrlFound, mne)
                            If mne.Width > k Then k = mne.Width
                            ' The cursor moves down by the control's height plus 1 and is snapped
                            ' again; from 40 with height 25 it goes to 66 before snapping.
                            _contextY += mne.Height + 1
                            _contextY = AppState.DisplayState.FormStates(WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_Y(_contextY)

                            ' Wrap test: with panel height 500 and top offset 30 the limit is 470;
                            ' _contextY 450 plus height 25 gives 475, so Y returns to oldposy and
                            ' X moves right by the widest width k.
                            If _contextY + mne.Height > ContentPanel.Height - GetTopOffset() - 0 Then
                                _contextY = oldposy
                                _contextX += k
                                _contextX = AppState.DisplayState.FormStates(WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_X(_contextX)
                                k = 0
                            End If
                            ' Redo state is recorded after placement and the cursor update,
                            ' closing the undo step opened above.
                            PushRedoState(tmse)
                            tmse.Selected = True
                            CountUpdatableControls(WindowIndex)
                            ' Only controls accepted by ShouldLogChannel trigger the log update at
                            ' the end.
                            If DisplayLogging.LogManager.ShouldLogChannel(tmse, False, False) Then oneobj = True
                        Next
                    End If

                Else
                    Return
                End If

            ' Same flow as 2/4/5, but with single selection, title positions 0, fixed slider
            ' settings, a pot range step and a spacing of 3 instead of 1.
            Case 6 'channel single value
                AppState.DisplayState.Settings.Message = CalibrationLoading.CalibrationLoader.SharedMessage
                AppState.DisplayState.Settings.Counter = CalibrationLoading.CalibrationLoader.SharedCounter
                AppState.DisplayState.Settings.FilterText = ""
                AppState.DisplayState.Settings.FilterIndex = 0
                StreamCopy.AppUtilities.SaveDeviceInformation(cc)

                AppState.DisplayState.Settings.SelectChannel = True
                AppState.DisplayState.Settings.CalibrationMode = False
                AppState.DisplayState.Settings.TableName = "Channels"
                ' SingleSelection True asks the dialog for one channel; the loop below still walks
                ' every entry left in PageRecords.
                AppState.DisplayState.Settings.SingleSelection = True
                AppState.DisplayState.Settings.ShowCurves = False
                'New channeL
                ReDim AppState.DisplayState.PageRecords(0)
                AppState.DisplayState.PageRecords(0).Reset()

                Dim oldopenFormDeviceChannelOnce As Boolean = App.Devices.MdiController.OpenDeviceChannelOnce
                App.Devices.MdiController.OpenDeviceChannelOnce = True
                AppState.DisplayState.PendingCount = WindowIndex
                My.Forms.FrmDeviceChannel.ShowDialog(My.Forms.frmMDI)
                App.Devices.MdiController.OpenDeviceChannelOnce = oldopenFormDeviceChannelOnce

                If AppState.DisplayState.Settings.DeviceFileName <> "" And AppState.DisplayState.PageRecords(0).Caption <> "" Then

                    Dim origrpnm As String = ""

                    If AppState.DisplayState.FormStates(WindowIndex).SetCurrentDtb(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.RemoteDeviceManager, AppState.DisplayState.Settings.DeviceFileName, App.Devices.MdiController.DeviceXmlStore) Then
                        Dim devfound As Boolean = False
                        TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(App.Devices.MdiController.RemoteAgent, App.Devices.MdiController.DeviceXmlStore, App.Devices.MdiController.ServerNodes(0).ECTCommObj, StreamCopy.AppUtilities.RecentItems, AppState.DisplayState.IsTooltipShown, devfound, True, True, AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted, AppState.DisplayState.Settings.DeviceFileName, origrpnm)

                        Dim k As Int32 = 0
                        For jghguh As Integer = 0 To UBound(AppState.DisplayState.PageRecords)

                            Dim nw As Integer = ControlConfiguration.CalibrationWindowLoader.NextControlId(WindowIndex)
                            Dim AC As String = ControlConfiguration.CalibrationWindowLoader.BuildTimestampedId(WindowIndex, nw)
                            Dim tmse As New VallaLin.CtrlWinClass With {.AlignToDB = If(AppState.DisplayState.PageCount = 1, True, False), .MyKeyInCollection = AC, .windowindex = WindowIndex, .ID = nw, .OrdineScritturaPerLogStoreEChart = nw, .tipo = b, .CustomTitleForeColor = AppState.DisplayState.TitleForeColor, .CustomTitleBackColor = AppState.DisplayState.OffsetY, .CustomValueForecolor = AppState.DisplayState.TimerInterval, .CustomValueBackcolor = AppState.DisplayState.RetryCount}
                            Dim myfont As New Font(AppState.DisplayState.DisplayFont.Name, AppState.DisplayState.DisplayFont.Size, AppState.DisplayState.DisplayFont.Style)
                            tmse.ControlFont = myfont
                            tmse.ControlUnzoomedXPosition = _contextX * App.Devices.MdiController.DefaultPageRows
                            tmse.ControlUnzoomedYPosition = _contextY * App.Devices.MdiController.DefaultColumnCount
                            tmse.CtrlAggiornabile = False
                            ' Positions 0 place title and auxiliary text differently from cases 2,
                            ' 4 and 5; PotSliderID and PotSliderOrientation take the fixed values
                            ' shown.
                            tmse.CustomTitlePosition = 0
                            tmse.CustomAuxiliaryTextPosition = 0
                            tmse.PotSliderID = 7
                            tmse.PotSliderOrientation = 1
                            PushUndoState(tmse)
                            Dim oo, ogo, o As String
                            oo = ""
                            ogo = ""
                            o = ""
                            App.Devices.MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM(AppState.DisplayState.Settings.DeviceFileName, oo, ogo, o)
                            tmse.DbMis_set(oo, ogo, o)
                            tmse.DtbChannelIndex = AppState.DisplayState.PageRecords(jghguh).Group
                            tmse.VarAddressAndSize.VarSource.StaticTableIndex = AppState.DisplayState.PageRecords(jghguh).Group
                            tmse.VarAddressAndSize.VarSource.FactoryName = AppState.DisplayState.PageRecords(jghguh).Caption
                            tmse.DbMisBasePuro_set(origrpnm)
                            If origrpnm <> "" Then
                                If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(origrpnm).ElfOriented Then
                                    tmse.VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.ElfAddress
                                Else
                                    tmse.VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.PhysicalAddress
                                End If
                            End If
                            ControlConfiguration.CalibrationWindowLoader.ApplyTitleColors(AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, tmse)
                            ControlConfiguration.CalibrationWindowLoader.ApplyValueColors(AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, tmse)

                            Form0A_Descriptor_ChannelsDevicesVariables_CorrToRealDevices(tmse)

                            App.Devices.MdiController.ServerNodes(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(AppState.DisplayState.IsTooltipShown, tmse)
                            Dim dbApplied As Boolean
                            ControlConfiguration.CalibrationWindowLoader.ApplyControlDatabaseValues(tmse, False, dbApplied)

                            tmse.SamplingType = LandaVik.LorneNex.SamplingTypes.Periodic
                            tmse.CtrlAggiornabile = True
                            AppState.DisplayState.ControlCache(WindowIndex).Add(tmse.ID, tmse)

                            CreateControl(tmse)

                            ' The pot range is configured after CreateControl and before
                            ' placement.
                            DeviceLink.DeviceLinkModule.ConfigurePotRange(WindowIndex, tmse)

                            Dim created As Boolean = True
                            Dim insidegroupyn As Boolean = False
                            PlaceControl(created, tmse, -1, insidegroupyn, True, True, False)

                            Dim ctrlFound As Boolean
                            Dim mne As New System.Windows.Forms.Control
                            TryGetControl(tmse.MyKeyInCollection, ctrlFound, mne)
                            If mne.Width > k Then k = mne.Width
                            ' Slider controls are stacked 3 apart, against 1 in cases 2, 4 and 5.
                            _contextY += mne.Height + 3
                            _contextY = AppState.DisplayState.FormStates(WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_Y(_contextY)

                            If _contextY + mne.Height > ContentPanel.Height - GetTopOffset() - 0 Then
                                _contextY = oldposy
                                _contextX += k
                                _contextX = AppState.DisplayState.FormStates(WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_X(_contextX)
                                k = 0
                            End If

                            PushRedoState(tmse)
                            tmse.Selected = True
                            CountUpdatableControls(WindowIndex)
                            If DisplayLogging.LogManager.ShouldLogChannel(tmse, False, False) Then oneobj = True

                        Next
                    End If
                Else
                    Return
                End If

            ' Calibration tables: the cursor restarts at the left edge under the existing
            ' controls, and new controls stack downward with no column wrap.
            Case 103, 104, 105     'Device Calibration Curves
                ' Called on the window state before any calibration selection is made.
                AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso_Azzeramento()
                Dim maxposy As Int32 = -1
                _contextX = 0
                _contextY = 0
                ' Every cached control that can be found is scanned; the one with the largest Top
                ' sets _contextY to its bottom plus 1. Tops 10 (height 20) and 80 (height 30) give
                ' 111 before snapping, since Top, not bottom, decides.
                For Each scf As VallaLin.CtrlWinClass In AppState.DisplayState.ControlCache(WindowIndex).Values
                    Dim ctrlFound As Boolean
                    Dim mne As New System.Windows.Forms.Control
                    TryGetControl(scf.MyKeyInCollection, ctrlFound, mne)
                    If ctrlFound = True Then
                        If mne.Top > maxposy Then
                            _contextY = mne.Top + mne.Height + 1
                            _contextY = AppState.DisplayState.FormStates(WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_Y(_contextY)
                            maxposy = mne.Top
                        End If
                    End If
                Next

                AppState.DisplayState.Settings.Message = CalibrationLoading.CalibrationLoader.SharedMessage
                AppState.DisplayState.Settings.Counter = CalibrationLoading.CalibrationLoader.SharedCounter
                AppState.DisplayState.Settings.FilterText = ""
                AppState.DisplayState.Settings.FilterIndex = 0
                StreamCopy.AppUtilities.SaveDeviceInformation(cc)

                AppState.DisplayState.Settings.SelectChannel = True
                ' CalibrationMode True; the window's 1-based index is passed 0-based (3 becomes 2)
                ' and is written back +1 after the dialog.
                AppState.DisplayState.Settings.CalibrationMode = True
                AppState.DisplayState.Settings.CalibrationIndex = AppState.DisplayState.FormStates(WindowIndex).Base.ProgressiveMemoryMapCalibration1BasedIndex - 1
                ' The dialog starts from the window's current descriptor name and category;
                ' GetName and GetCategory are read back into Base afterwards.
                AppState.DisplayState.Settings.CalibrationType = New AppState.DisplayState.SoftwareInfo(AppState.DisplayState.FormStates(WindowIndex).Base.CalibrationDescriptorName, AppState.DisplayState.FormStates(WindowIndex).Base.CalibrationCategory)
                ' The kind picks the dialog table: 103 values, 104 curves, 105 maps; ShowCurves is
                ' True for curves and maps.
                Select Case b
                    Case 103
                        AppState.DisplayState.Settings.TableName = "CalibrationValues"
                        AppState.DisplayState.Settings.ShowCurves = False
                    Case 104
                        AppState.DisplayState.Settings.TableName = "CalibrationCurves"
                        AppState.DisplayState.Settings.ShowCurves = True
                    Case 105
                        AppState.DisplayState.Settings.TableName = "CalibrationMaps"
                        AppState.DisplayState.Settings.ShowCurves = True
                End Select
                AppState.DisplayState.Settings.SingleSelection = False
                ReDim AppState.DisplayState.PageRecords(0)
                AppState.DisplayState.PageRecords(0).Reset()

                Dim z As Boolean = App.Devices.MdiController.OpenDeviceChannelOnce
                App.Devices.MdiController.OpenDeviceChannelOnce = True
                AppState.DisplayState.PendingCount = WindowIndex
                My.Forms.FrmDeviceChannel.ShowDialog(My.Forms.frmMDI)
                App.Devices.MdiController.OpenDeviceChannelOnce = z

                ' An empty device file skips creation but, having no Else, still runs the refresh
                ' tail.
                If AppState.DisplayState.Settings.DeviceFileName <> "" Then


                    Dim origrpnm As String = ""
                    Dim devfound As Boolean = False

                    TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(App.Devices.MdiController.RemoteAgent, App.Devices.MdiController.DeviceXmlStore, App.Devices.MdiController.ServerNodes(0).ECTCommObj, StreamCopy.AppUtilities.RecentItems, AppState.DisplayState.IsTooltipShown, devfound, True, True, AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted, AppState.DisplayState.Settings.DeviceFileName, origrpnm)
                    ' Whether the device is ELF-oriented decides which selection counts as valid
                    ' just below.
                    Dim uuu As Boolean = App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(origrpnm).ElfOriented
                    ' An ELF device needs a caption; any other device needs Row >= 0. Row 0 with
                    ' an empty caption is accepted only for a non-ELF device.
                    If AppState.DisplayState.Settings.DeviceFileName <> "" And ((AppState.DisplayState.PageRecords(0).Caption <> "" And uuu) Or (AppState.DisplayState.PageRecords(0).Row >= 0 And Not uuu)) Then

                        ' If SetCurrentDtb fails, no control is built, yet UpdateCalibrationView
                        ' below still runs.
                        If AppState.DisplayState.FormStates(WindowIndex).SetCurrentDtb(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.RemoteDeviceManager, AppState.DisplayState.Settings.DeviceFileName, App.Devices.MdiController.DeviceXmlStore) Then
                            ControlConfiguration.CalibrationWindowLoader.LoadColorSettings(AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset)
                            Dim dtb As DataTable
                            Select Case b
                                Case 103
                                    ' The DataTable matching the kind is handed to LoadCalibration
                                    ' for every control built below.
                                    dtb = AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("CalibrationValues")
                                Case 104
                                    dtb = AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("CalibrationCurves")
                                Case 105
                                    dtb = AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("CalibrationMaps")
                                Case Else
                                    Return
                            End Select

                            ' The window records which calibration kind it now lists.
                            AppState.DisplayState.FormStates(WindowIndex).CalibrationListType = b

                            ' The dialog's device choice and calibration index become the window's
                            ' Base settings; Devicename is updated only when a device name came
                            ' back.
                            AppState.DisplayState.FormStates(WindowIndex).Base.DeviceCompleFileName_full = AppState.DisplayState.Settings.DeviceFileName
                            AppState.DisplayState.FormStates(WindowIndex).Base.DeviceShortName_base = AppState.DisplayState.Settings.DeviceShortName
                            If origrpnm <> "" Then
                                AppState.DisplayState.FormStates(WindowIndex).Base.Devicename = App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(origrpnm).GetDeviceKeyWithOrWithoutMultiDeviceId()
                            End If
                            AppState.DisplayState.FormStates(WindowIndex).Base.ProgressiveMemoryMapCalibration1BasedIndex = AppState.DisplayState.Settings.CalibrationIndex + 1
                            AppState.DisplayState.FormStates(WindowIndex).Base.CalibrationDescriptorName = AppState.DisplayState.Settings.CalibrationType.GetName()
                            ' The extension is looked up in the dataset by descriptor name and
                            ' written straight into Base.
                            TalvaLor.CalibrationModule.GetCustomExtensionBasedOnDescriptorName(AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, AppState.DisplayState.Settings.CalibrationType.GetName(), AppState.DisplayState.FormStates(WindowIndex).Base.CalibrationExtensionWithoutStartingDot)
                            AppState.DisplayState.FormStates(WindowIndex).Base.CalibrationCategory = AppState.DisplayState.Settings.CalibrationType.GetCategory()

                            Dim k As Int32 = 0
                            For jghguh As Integer = 0 To UBound(AppState.DisplayState.PageRecords)
                                Dim nw As Integer = ControlConfiguration.CalibrationWindowLoader.NextControlId(WindowIndex)
                                Dim AC As String = ControlConfiguration.CalibrationWindowLoader.BuildTimestampedId(WindowIndex, nw)
                                ' Built empty and filled field by field, because the address
                                ' source has to be set before LoadCalibration reads it.
                                Dim tmse As New VallaLin.CtrlWinClass

                                Dim oo, ogo, o As String
                                oo = ""
                                ogo = ""
                                o = ""
                                App.Devices.MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM(AppState.DisplayState.Settings.DeviceFileName, oo, ogo, o)
                                tmse.DbMis_set(oo, ogo, o)
                                ' ELF entries keep caption and row offset; database entries also
                                ' take the record's Column as both CustomSize and
                                ' VariableDesignedSize.
                                If uuu = True Then
                                    tmse.VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.ElfAddress
                                    tmse.VarAddressAndSize.VarSource.FactoryName = AppState.DisplayState.PageRecords(jghguh).Caption
                                    tmse.VarAddressAndSize.VarSource.CalibrationOffset = AppState.DisplayState.PageRecords(jghguh).Row
                                Else
                                    tmse.VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.DatabaseAddress
                                    tmse.VarAddressAndSize.VarSource.FactoryName = AppState.DisplayState.PageRecords(jghguh).Caption
                                    tmse.VarAddressAndSize.VarSource.CalibrationOffset = AppState.DisplayState.PageRecords(jghguh).Row
                                    tmse.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown) = AppState.DisplayState.PageRecords(jghguh).Column
                                    tmse.VarAddressAndSize.VarSource.VariableDesignedSize(AppState.DisplayState.IsTooltipShown) = AppState.DisplayState.PageRecords(jghguh).Column

                                End If

                                tmse.MyKeyInCollection = AC
                                tmse.windowindex = WindowIndex
                                tmse.ID = nw
                                tmse.OrdineScritturaPerLogStoreEChart = nw
                                tmse.tipo = b
                                tmse.ControlUnzoomedXPosition = _contextX * App.Devices.MdiController.DefaultPageRows
                                tmse.ControlUnzoomedYPosition = _contextY * App.Devices.MdiController.DefaultColumnCount
                                tmse.CtrlAggiornabile = False
                                Dim sameoffsetdowhileaddtoscale As Boolean = False
                                ' Calibration is loaded before PushUndoState, so here the undo
                                ' snapshot already holds the loaded data, unlike the other cases.
                                LoadCalibration(App.Devices.MdiController.ActiveChildForm, tmse, dtb, AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, origrpnm, sameoffsetdowhileaddtoscale)
                                PushUndoState(tmse)
                                App.Devices.MdiController.ServerNodes(0).ECTCommObj.SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(AppState.DisplayState.IsTooltipShown, tmse)
                                ' Scalar values (103) sample Periodic; curves and maps (104, 105)
                                ' show a grid and sample OnChangeAndPeriodic.
                                Select Case b
                                    Case 103
                                        tmse.SamplingType = LandaVik.LorneNex.SamplingTypes.Periodic
                                    Case 104, 105
                                        tmse.GridIsVisible = True
                                        tmse.SamplingType = LandaVik.LorneNex.SamplingTypes.OnChangeAndPeriodic
                                    Case Else
                                End Select

                                tmse.CtrlAggiornabile = True
                                ' Both flags are set before CreateControl so that the new
                                ' calibration array is treated as on its first run with a fresh
                                ' layout.
                                tmse.CalibrationArray_First_Run = True
                                tmse.CalibrationArray_Reset_Layout = True
                                AppState.DisplayState.ControlCache(WindowIndex).Add(tmse.ID, tmse)
                                CreateControl(tmse)
                                Dim created As Boolean = True
                                Dim insidegroupyn As Boolean = False
                                PlaceControl(created, tmse, -1, insidegroupyn, True, True, False)

                                Dim ctrlFound As Boolean
                                Dim mne As New System.Windows.Forms.Control
                                TryGetControl(tmse.MyKeyInCollection, ctrlFound, mne)

                                If mne.Width > k Then k = mne.Width
                                ' Controls only stack downward here; k is updated but no wrap test
                                ' follows.
                                _contextY += mne.Height + 1
                                _contextY = AppState.DisplayState.FormStates(WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_Y(_contextY)

                                PushRedoState(tmse)
                                tmse.Selected = True
                                CountUpdatableControls(WindowIndex)
                                If DisplayLogging.LogManager.ShouldLogChannel(tmse, False, False) Then oneobj = True

                                ' When the window holds exactly one object, the calibration
                                ' passage is refreshed and sent with the arguments 1000 and
                                ' Nothing as given.
                                If AppState.DisplayState.FormStates(WindowIndex).QuantitaOggettiFinestra = 1 Then
                                    ControlConfiguration.CalibrationWindowLoader.RefreshCalibrationPassage(WindowIndex)
                                    CalibrationNotifications.WindowMessageNotifier.SendCopyDataPayload(AppState.DisplayState.FormStates(WindowIndex).CalibrazionePassaggio, 1000, Nothing)
                                End If

                            Next
                        End If
                        ' Runs whenever the selection check above passed, whether or not
                        ' SetCurrentDtb succeeded.
                        UpdateCalibrationView(True)
                    Else
                        ' An invalid selection for the device type returns before the refresh
                        ' tail.
                        Return
                    End If

                End If

            ' Exactly one control is built whatever PageRecords holds; SelectChannel False primes
            ' the dialog differently from the channel kinds.
            Case 11, 13      '11 = DevicVariable Digital Leds, 13 = descriptor

                AppState.DisplayState.Settings.Message = CalibrationLoading.CalibrationLoader.SharedMessage
                AppState.DisplayState.Settings.Counter = CalibrationLoading.CalibrationLoader.SharedCounter
                AppState.DisplayState.Settings.FilterText = ""
                AppState.DisplayState.Settings.FilterIndex = 0
                StreamCopy.AppUtilities.SaveDeviceInformation(cc)

                AppState.DisplayState.Settings.SelectChannel = False
                AppState.DisplayState.Settings.CalibrationMode = False
                AppState.DisplayState.Settings.TableName = "Channels"
                AppState.DisplayState.Settings.SingleSelection = False
                AppState.DisplayState.Settings.ShowCurves = False

                ReDim AppState.DisplayState.PageRecords(0)
                AppState.DisplayState.PageRecords(0).Reset()

                Dim oldopenFormDeviceChannelOnce As Boolean = App.Devices.MdiController.OpenDeviceChannelOnce
                App.Devices.MdiController.OpenDeviceChannelOnce = True
                AppState.DisplayState.PendingCount = WindowIndex
                My.Forms.FrmDeviceChannel.ShowDialog(My.Forms.frmMDI)
                App.Devices.MdiController.OpenDeviceChannelOnce = oldopenFormDeviceChannelOnce

                ' Only the device file is checked; no caption or row is needed for these kinds.
                If AppState.DisplayState.Settings.DeviceFileName <> "" Then
                    Dim nwvr As Integer = ControlConfiguration.CalibrationWindowLoader.NextControlId(WindowIndex)
                    Dim ACvr As String = ControlConfiguration.CalibrationWindowLoader.BuildTimestampedId(WindowIndex, nwvr)
                    Dim tmse As New VallaLin.CtrlWinClass With {.MyKeyInCollection = ACvr, .windowindex = WindowIndex, .ID = nwvr, .OrdineScritturaPerLogStoreEChart = nwvr, .tipo = b, .CustomTitleForeColor = AppState.DisplayState.TitleForeColor, .CustomTitleBackColor = AppState.DisplayState.OffsetY, .CustomValueForecolor = AppState.DisplayState.TimerInterval, .CustomValueBackcolor = AppState.DisplayState.RetryCount}
                    myfontstyle = AppState.DisplayState.DisplayFont.Style
                    Dim myfont As New Font(AppState.DisplayState.DisplayFont.Name, AppState.DisplayState.DisplayFont.Size, myfontstyle)
                    tmse.ControlFont = myfont
                    tmse.ControlUnzoomedXPosition = _contextX * App.Devices.MdiController.DefaultPageRows
                    tmse.ControlUnzoomedYPosition = _contextY * App.Devices.MdiController.DefaultColumnCount
                    tmse.CtrlAggiornabile = False
                    ' In a single-line If, every statement after Then, colons included, runs only
                    ' when the test holds; for 11 that means title and auxiliary positions 1,
                    ' format "##0", empty auxiliary text and DATA_INTEGER.
                    If b = 11 Then tmse.CustomTitlePosition = 1 : tmse.CustomAuxiliaryTextPosition = 1 : tmse.CustomFormat = "##0" : tmse.CustomAuxiliaryText = "" : tmse.RepresentationAndControlType = ECTBlockClass.DATA_INTEGER
                    If b = 13 Then tmse.CustomTitlePosition = 0 : tmse.CustomAuxiliaryTextPosition = 0


                    Dim oo, ogo, o As String
                    oo = ""
                    ogo = ""
                    o = ""
                    App.Devices.MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM(AppState.DisplayState.Settings.DeviceFileName, oo, ogo, o)
                    ' DbMis_set must run before the SetCurrentDtb test, which reads the file name
                    ' back through DbMisCompleto_get.
                    tmse.DbMis_set(oo, ogo, o)
                    Dim Aggiunta_Nome_Punto As String = ""
                    ' If loading fails, no undo state is pushed and no control is created, but the
                    ' refresh tail still runs.
                    If AppState.DisplayState.FormStates(WindowIndex).SetCurrentDtb(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.RemoteDeviceManager, tmse.DbMisCompleto_get(), App.Devices.MdiController.DeviceXmlStore) Then
                        PushUndoState(tmse)

                        Dim devfound As Boolean = False
                        ' Aggiunta_Nome_Punto, passed last, is stored by DbMisBasePuro_set and is
                        ' the name given to CalcolaIndirizzoASize below.
                        TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(App.Devices.MdiController.RemoteAgent, App.Devices.MdiController.DeviceXmlStore, App.Devices.MdiController.ServerNodes(0).ECTCommObj, StreamCopy.AppUtilities.RecentItems, AppState.DisplayState.IsTooltipShown, devfound, True, True, AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted, tmse.DbMisCompleto_get(), Aggiunta_Nome_Punto)
                        tmse.DbMisBasePuro_set(Aggiunta_Nome_Punto)
                        ControlConfiguration.CalibrationWindowLoader.ApplyTitleColors(AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, tmse)
                        ControlConfiguration.CalibrationWindowLoader.ApplyValueColors(AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, tmse)
                        tmse.CustomTitle = "0x0"

                        ' DatabaseAddress is set first because CalcolaIndirizzoASize receives this
                        ' type along with StaticTableIndex.
                        tmse.VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.DatabaseAddress
                        tmse.VarAddressAndSize.CalcolaIndirizzoASize(App.Devices.MdiController.ServerNodes(0).ECTCommObj, Aggiunta_Nome_Punto, AppState.DisplayState.IsTooltipShown, tmse.VarAddressAndSize.VarSource.Type, tmse.VarAddressAndSize.VarSource.StaticTableIndex, "", 0UL, 0)
                        tmse.CustomScaling = New GallaNor.ScaleConverter
                        ' Both assignments belong to the b = 13 test: the descriptor gets
                        ' CustomSize 1 and EsponenteBase2NByteMemDumpRiga 4.
                        If b = 13 Then tmse.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown) = 1 : tmse.EsponenteBase2NByteMemDumpRiga = 4
                        tmse.SamplingType = LandaVik.LorneNex.SamplingTypes.Periodic


                        tmse.CtrlAggiornabile = True
                        AppState.DisplayState.ControlCache(WindowIndex).Add(tmse.ID, tmse)
                        CreateControl(tmse)
                        Dim created As Boolean = True
                        Dim insidegroupyn As Boolean = False
                        PlaceControl(created, tmse, -1, insidegroupyn, True, True, False)
                        PushRedoState(tmse)
                        tmse.Selected = True
                        CountUpdatableControls(WindowIndex)
                        If DisplayLogging.LogManager.ShouldLogChannel(tmse, False, False) Then oneobj = True
                    End If
                Else
                    Return
                End If

            ' These kinds, like Case Else, create nothing and go straight to the refresh tail.
            Case 3, 7, 8, 9, 10, 12

            Case Else

        End Select

        ' The refresh tail runs for every b unless a case returned early.
        RefreshLayout(False)
        DeviceLink.DeviceLinkModule.RefreshWindowControls(WindowIndex)
        DeviceLink.DeviceLinkModule.ReconnectIfNeeded()
        Dim ErrorEsiste3 As Boolean = False
        RefreshStatus(ErrorEsiste3)
        ' DataModified is set even when no control was added, for example for kind 3.
        DataModified = True
        ControlConfiguration.CalibrationWindowLoader.RefreshLearnState()
        ' RefreshControls runs only when GetChildKind reports WindowResult.None.
        If GetChildKind() = ControlConfiguration.CalibrationWindowLoader.WindowResult.None Then
            RefreshControls(False, False, False)
        End If

        ' The channel and calibration kinds refresh the selection in mode 3; every other kind, 1,
        ' 11 and 13 included, uses mode 2.
        Select Case b
            Case 2, 4, 5, 6, 103, 104, 105
                RefreshSelection(3, False)
            Case Else
                RefreshSelection(2, False)
        End Select

        ' A log update is requested only if some new control qualified and the window has logging
        ' enabled.
        If oneobj = True Then
            If AppState.DisplayState.FormStates(WindowIndex).LogEnable = True Then
                DisplayLogging.LogManager.RequestLogUpdate(AppState.DisplayState.DisplayForms(WindowIndex).IsActive)
            End If
        End If

        ' The Boolean results are not acted on; the empty If bodies only evaluate the calls.
        Dim ref As Single = 1
        If ComputeFitRatio(True, False, ref) Then
        End If
        If SelectStackedControls(True) Then
        End If

    End Sub

End Class
End Namespace
