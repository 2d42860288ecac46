' Turns the display's per-device columns into polling lists, exchanges them with the communication
' layer, and keeps the per-device cache entries that say where each device's data sits in a flat
' slots array. Columns are first added per device, with the device's entry counting them. A
' rebuild then makes one variable location per column and one info record per device, and hands
' both to the archive-merging sync path or to ReadSharedDeviceVariables. When the shared
' ConnectionMode ends at 2, the results are laid out in slots, and later byte reads look them up
' by address. The remaining routines record read outcomes, push potentiometer values, flag devices
' for a communication check and switch the device link on or off, waiting first for any queued
' background check.
Imports VallaLin
Imports GallaNor
Imports LandaVik

Namespace BitSequenceConversion
Partial Friend Module BitSequenceHelper

    Public CycleCounterExtended As Integer

    ''' <summary>
    ''' Appends count columns for one device, numbered on from the device's ThirdIndex, which serves
    ''' as the running count of columns the device already has. Columns are used from index 1, since
    ''' columnCount is raised before each write. Example: baseAddress 100, count 3 and ThirdIndex 2
    ''' give first 3 and last 5; the new columns get MinWidth 100, 101 and 102, each with MaxWidth
    ''' 102, and ThirdIndex becomes 5.
    ''' </summary>
    Public Sub AppendDeviceRange(ByRef entries As Dictionary(Of String, DeviceCacheEntry), ByVal deviceName As String, ByRef columns() As AppState.DisplayState.ColumnInfo, ByRef columnCount As Integer, ByVal baseAddress As ULong, ByVal count As Integer)
        If Not entries.ContainsKey(deviceName) Then entries.Add(deviceName, New DeviceCacheEntry)
        ' The array grows to twice its upper bound plus count. For example, UBound 10, columnCount
        ' 8 and count 4 give 12 > 10, so the array becomes 0 to 24.
        If columnCount + count > UBound(columns) Then ReDim Preserve columns(UBound(columns) * 2 + count)
        Dim first As Long = entries(deviceName).ThirdIndex + 1
        Dim last As Long = first + count - 1
        Dim x As Long
        Dim entry As DeviceCacheEntry
        For x = first To last
            columnCount += 1
            ' CUInt narrows the 64-bit sum, so an address above the UInt32 range raises
            ' OverflowException under VB's default integer checks instead of wrapping.
            columns(columnCount).MinWidth = CUInt(baseAddress + (x - first))
            columns(columnCount).MaxWidth = CUInt(baseAddress + (last - first))
            columns(columnCount).Header = deviceName
        Next
        ' The entry is copied out, changed and stored back under the same key, so the dictionary
        ' holds the new ThirdIndex afterwards.
        entry = entries(deviceName)
        entry.ThirdIndex = entries(deviceName).ThirdIndex + count
        entries(deviceName) = entry
    End Sub

    ''' <summary>
    ''' True for every value below 2^32, that is, any value that fits in 32 unsigned bits;
    ''' 4294967296 and above give False.
    ''' </summary>
    Public Function IsNegativeValue(ByVal value As ULong) As Boolean
        Return value < 4294967296
    End Function

    ''' <summary>
    ''' Fills data and returns True only when the device has a cache entry with IsEnabled set; an
    ''' unknown or disabled device returns False and leaves data as it was.
    ''' </summary>
    Public Function TryFillDeviceValues(ByRef entries As Dictionary(Of String, DeviceCacheEntry), ByRef slots() As ChannelSlot, ByVal deviceName As String, ByVal address As ULong, ByVal length As Integer, ByRef data() As Byte) As Boolean
        If address < 0 Then
            Return False
        Else
            If entries.ContainsKey(deviceName) Then
                If entries(deviceName).IsEnabled Then
                    FillDeviceBytes(entries, slots, deviceName, address, length, data)
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds a length-prefixed buffer from the first slot in the device's FirstIndex..SecondIndex
    ''' range whose Stamp equals address. ReDim gives length + 1 zeroed bytes. data(0) holds the
    ''' length when it fits in a byte, and 0 from 256 up. data(1..length) take the Kind of
    ''' consecutive slots starting at the match. Example: length 3 and a match at slot 7 give {3,
    ''' Kind(7), Kind(8), Kind(9)}.
    ''' </summary>
    Public Sub FillDeviceBytes(ByRef entries As Dictionary(Of String, DeviceCacheEntry), ByRef slots() As ChannelSlot, ByVal deviceName As String, ByVal address As ULong, ByVal length As Integer, ByRef data() As Byte)
        ReDim data(length)
        Dim o, s, x, y As Long
        Dim z As Long = UBound(slots)
        x = entries(deviceName).FirstIndex
        y = entries(deviceName).SecondIndex
        ' With no matching Stamp the loop ends without writing anything, so data stays all zero,
        ' length byte included.
        For o = x To y
            If slots(o).Stamp = address Then
                If length < 256 Then
                    data(0) = CByte(length)
                Else
                    data(0) = 0
                End If
                For s = 1 To length
                    ' The copy is bounded only by the end of slots, not by SecondIndex, so
                    ' positions past the last slot stay 0.
                    If Not (o + s - 1 > z) Then
                        data(s) = slots(o + s - 1).Kind
                    End If
                Next
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the polling arrays from the display columns whose Header names a device. When
    ''' ConnectionMode ends at 2, it lays out slots so that each device owns the contiguous range
    ''' FirstIndex..SecondIndex. varLocations and deviceInfos are both used from index 1, and index
    ''' 0 stays empty.
    ''' </summary>
    Public Sub RebuildPollingLists(ByVal columnCount As Integer, ByRef entries As Dictionary(Of String, DeviceCacheEntry), ByRef slots() As ChannelSlot)
        Dim varLocations() As ECTCommunicationModule.ID11BIT_NAMED_DeviceVarLocation
        Dim deviceInfos() As ECTCommunicationModule.ID11BIT_NAMED_DeviceShortInfoExtended
        Dim varCount As Integer = 0
        Dim o As Integer
        ' s is the next free varLocations index and stays equal to varCount + 1 while building; x
        ' is the next deviceInfos index.
        Dim s As Integer = 1
        Dim x As Short = 1
        ReDim varLocations(0)
        ReDim deviceInfos(0)
        Dim deviceNames As New List(Of String)
        Dim deviceCount As Integer

        ' Keys are copied first so entries can be written back inside the next loop without
        ' touching the collection being enumerated.
        For Each key As String In entries.Keys
            deviceNames.Add(key)
        Next

        For Each deviceName As String In deviceNames
            ' ThirdIndex counts the columns the device was given; a device with none gets no
            ' polling entries and is only marked enabled.
            If entries(deviceName).ThirdIndex > 0 Then
                ' Room for ThirdIndex more variables is reserved before the column scan, and any
                ' surplus is trimmed once all devices are done.
                ReDim Preserve varLocations(UBound(varLocations) + entries(deviceName).ThirdIndex)
                ReDim Preserve deviceInfos(x)
                For o = 1 To columnCount
                    ' Each column headed with this device becomes one variable spanning
                    ' MinWidth..MaxWidth, with its value cleared to 0.
                    If AppState.DisplayState.ColumnInfos(o).Header = deviceName Then
                        varLocations(s).Devicename = deviceName
                        varLocations(s).DLV.idDevice = CByte(App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(deviceName).AskBaseCANId_Application_IDEFI)
                        varLocations(s).DLV.MemAddr = AppState.DisplayState.ColumnInfos(o).MinWidth
                        varLocations(s).DLV.MemAddrEnd = AppState.DisplayState.ColumnInfos(o).MaxWidth
                        varLocations(s).DLV.Value = 0
                        varCount += 1
                        s = CShort(s + 1)
                    End If
                Next
                deviceInfos(x).Devicename = deviceName
                deviceInfos(x).DSIE.idDevice = CByte(App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(deviceName).AskBaseCANId_Application_IDEFI)
                ' On a CAN line the base identifier is FourthIndex * 8, so 5 gives 40; on any
                ' other line FourthIndex is used unchanged.
                If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(deviceName).LineString_Application = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.CAN) Then
                    deviceInfos(x).DSIE.baseCANId = entries(deviceName).FourthIndex * 8
                Else
                    deviceInfos(x).DSIE.baseCANId = entries(deviceName).FourthIndex
                End If
                deviceInfos(x).DSIE.maskCANId = entries(deviceName).FifthIndex
                deviceInfos(x).DSIE.protVers = entries(deviceName).Flag
                deviceInfos(x).DSIE.AllMyChannelsAreWorking = 0
                x = CShort(x + 1)
            Else
                Dim entry As DeviceCacheEntry = entries(deviceName)
                entry.IsEnabled = True
                entries(deviceName) = entry
            End If
        Next

        ' Cuts varLocations back to exactly 1..varCount; deviceCount becomes the number of devices
        ' that had columns.
        ReDim Preserve varLocations(varCount)
        deviceCount = UBound(deviceInfos)
        ' ConnectionMode rises one step here and one more after the empty check, never past 2.
        ' From 0 it ends at 1 when there is nothing to poll and at 2 otherwise, before the sync
        ' step may lower it.
        If ConnectionMode < 2 Then ConnectionMode += 1
        If varCount = 0 Or deviceCount = 0 Then Return
        If ConnectionMode < 2 Then ConnectionMode += 1
        ' Both paths receive the same arrays and counts; only the IsBusyCheckEnabled path merges
        ' them with the archive and queues the background worker.
        If IsBusyCheckEnabled Then
            MergeAndStartSync(varLocations, varCount, deviceInfos, deviceCount)
        Else
            ReadSharedDeviceVariables(varLocations, varCount, deviceInfos, deviceCount)
        End If

        ' Slots are rebuilt only in mode 2; in any other mode every listed device is simply marked
        ' enabled.
        If ConnectionMode = 2 Then
            If varCount > 0 Then
                ReDim slots(varCount)
                Dim lastDevice As String = ""
                x = 0
                ' Each change of Devicename is taken as the start of a new device, which relies on
                ' varLocations being grouped by device, as the build loop produces them. x pairs
                ' the x-th device met with deviceInfos(x).
                For s = 1 To varCount
                    Dim currentDevice As String = varLocations(s).Devicename
                    Dim lastEntry As DeviceCacheEntry
                    If lastDevice <> currentDevice Then
                        lastDevice = currentDevice
                        x = CShort(x + 1)
                        Dim firstEntry As DeviceCacheEntry = entries(currentDevice)
                        firstEntry.FirstIndex = s
                        ' The build loop wrote 0 to AllMyChannelsAreWorking, so the device is
                        ' enabled here only if the sync step replaced that value with a nonzero
                        ' one.
                        If Not (x > UBound(deviceInfos)) Then firstEntry.IsEnabled = deviceInfos(x).DSIE.AllMyChannelsAreWorking <> 0
                        entries(currentDevice) = firstEntry
                    End If
                    slots(s).Stamp = varLocations(s).DLV.MemAddr
                    slots(s).Kind = varLocations(s).DLV.Value
                    ' SecondIndex is rewritten on every slot, so it ends on the device's last
                    ' slot.
                    lastEntry = entries(currentDevice)
                    lastEntry.SecondIndex = s
                    entries(currentDevice) = lastEntry
                Next
            End If
        Else
            For deviceIndex As Integer = 1 To deviceCount
                Dim entry As DeviceCacheEntry = entries(deviceInfos(deviceIndex).Devicename)
                entry.IsEnabled = True
                entries(deviceInfos(deviceIndex).Devicename) = entry
            Next
        End If
    End Sub

    ''' <summary>
    ''' Uses a 15 ms interval and stores its rate in ElapsedSeconds: 1 / 0.015 ≈ 66.7 per second.
    ''' </summary>
    Public Function SetFastPollInterval() As Integer
        Dim retval As Integer = 15
        ElapsedSeconds = 1 / (retval / 1000.0)
        Return retval
    End Function

    ''' <summary>
    ''' Same as the fast version with 240 ms, giving 1 / 0.24 ≈ 4.17; the literal 240 is returned.
    ''' </summary>
    Public Function SetSlowPollInterval() As Integer
        Dim retval As Integer = 240
        ElapsedSeconds = 1 / (retval / 1000.0)
        Return 240
    End Function

    ''' <summary>
    ''' Finds devices that some control has enabled for communication but none of whose updatable
    ''' controls (ARRAY_MATRIX aside) has sampling turned on. CheckDeviceCommunication is then run
    ''' for each such device, and its result is discarded.
    ''' </summary>
    Public Sub UpdateDeviceEnabledFlags()

        Dim dict_dev_is_ok As New Dictionary(Of String, Boolean)

        ' dimensiono
        For Each key As String In App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR.Keys
            dict_dev_is_ok.Add(key, False)
        Next

        Dim this_guiobj As CtrlWinClass

        For Each guiindex_dict As Dictionary(Of Integer, CtrlWinClass) In AppState.DisplayState.ControlCache.Values
            For Each this_guiobj In guiindex_dict.Values
                If (this_guiobj.AbilitatoAllaComunicazione) Then
                    ' The control's DbMisBasePuro_get value is the key, matched exactly; a name
                    ' not among the device keys adds a new key that the later loops never visit.
                    dict_dev_is_ok(this_guiobj.DbMisBasePuro_get) = True
                End If
            Next this_guiobj
        Next guiindex_dict

        For Each keydev As String In App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR.Keys

            If dict_dev_is_ok(keydev) Then

                For Each guiindex_dict As Dictionary(Of Integer, CtrlWinClass) In AppState.DisplayState.ControlCache.Values
                    For Each this_guiobj In guiindex_dict.Values
                        If this_guiobj.CtrlAggiornabile Then
                            Select Case this_guiobj.tipo
                                Case MelriZa.CtrlTypeEnum.ARRAY_MATRIX
                                    Continue For
                            End Select
                            ' Here the device name is compared without regard to case.
                            If (this_guiobj.DbMisBasePuro_get.ToUpper = keydev.ToUpper) Then
                                If Not this_guiobj.SamplingType = LorneNex.SamplingTypes.Disabled Then
                                    ' One sampled control is enough to clear the flag; Exit For
                                    ' leaves only the inner loop, so the outer one keeps running
                                    ' with the flag already cleared.
                                    dict_dev_is_ok(keydev) = False
                                    Exit For
                                End If
                            End If
                        End If
                    Next this_guiobj
                Next guiindex_dict
            End If
        Next

        For Each keydev As String In App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR.Keys

            If dict_dev_is_ok(keydev) Then
                Dim es_ As Boolean = CheckDeviceCommunication(keydev, False)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Chooses a control's address from the communication submode of its form. Normal and read
    ''' modes use the variable's full address, and calibration mode uses baseAddress plus
    ''' CalibrationOffset. Any other mode returns a new AddressS without calling Initialize or
    ''' SetAddress.
    ''' </summary>
    Public Function ResolveControlAddress(ByVal control As CtrlWinClass, ByVal baseAddress As ULong) As AddressS
        Dim mode As MelriZa.DisplayFormStateClass.DISPLAYFORMMODE = AppState.DisplayState.FormStates(control.windowindex).Sottomodalita_comunicazione
        Select Case mode
            Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_NORMALE, MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_LETTURA
                Return control.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown)
            Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                ' Example: baseAddress 4096 and CalibrationOffset 16 give 4112.
                Return CreateAddress(CULng(baseAddress + control.VarAddressAndSize.VarSource.CalibrationOffset))
            Case Else
                Dim address As New AddressS
                Return address
        End Select
    End Function

    ''' <summary>
    ''' Initialize runs before SetAddress, so the address is applied to an initialised AddressS.
    ''' </summary>
    Public Function CreateAddress(ByVal address As ULong) As AddressS
        Dim result As New AddressS
        result.Initialize()
        result.SetAddress(address)
        Return result
    End Function

    ''' <summary>
    ''' Stores the outcome and Environment.TickCount time of the control's latest read. On failure,
    ''' it marks a potentiometer's side table as not loaded, when one exists, and downgrades a
    ''' Stable calibration array to Unstable.
    ''' </summary>
    Public Sub RecordReadResult(ByVal control As CtrlWinClass, ByVal success As Boolean)
        Dim foundArray, foundPot As Boolean
        control.RisultatoUltimaLettura = success
        control.LatestReadTime = Environment.TickCount
        If Not success Then
            Select Case control.tipo
                Case MelriZa.CtrlTypeEnum.POTENZIOMETRO
                    If control.tipo = MelriZa.CtrlTypeEnum.POTENZIOMETRO Then
                        Dim potControl As MelriZa.Controllo_tipo_potenziometro = AppState.DisplayState.DisplayForms(control.windowindex).GetPotentiometerControl(control.MyKeyInCollection, foundPot)
                        If control.ComePotenziometroHaTabellaLaterale() Then
                            If potControl.TabellaCollegatacaricataCorrettamente Then potControl.TabellaCollegatacaricataCorrettamente = False
                        End If
                    End If
                Case MelriZa.CtrlTypeEnum.ARRAY_CALIBRAZIONE, MelriZa.CtrlTypeEnum.ARRAY_CALIBRAZIONE_2D
                    Dim arrayControl As MelriZa.Controllo_tipo_CalibrationArray = AppState.DisplayState.DisplayForms(control.windowindex).GetCalibrationArrayControl(control.MyKeyInCollection, foundArray)
                    If arrayControl.Stability = LorneNex.ArrayStabilitylevels.Stable Then
                        arrayControl.Stability = LorneNex.ArrayStabilitylevels.Unstable
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Reconciles the new lists with the archived ones. A new device missing from the archive, or a
    ''' variable (matched by Devicename and MemAddr) found on one side only, sets ConnectionMode to
    ''' 0. Matched variables take the archived Value. While the mode is still 2 the archive replaces
    ''' the new lists, and an idle sync worker is given the result.
    ''' </summary>
    Public Sub MergeAndStartSync(ByRef varLocations() As ECTCommunicationModule.ID11BIT_NAMED_DeviceVarLocation, ByRef varCount As Integer, ByRef deviceInfos() As ECTCommunicationModule.ID11BIT_NAMED_DeviceShortInfoExtended, ByVal deviceCount As Integer)
        Dim deviceIndex As Integer
        Dim found As Boolean
        Dim archiveIdx As Integer

        For deviceIndex = 1 To deviceCount
            found = False
            For archiveIdx = 1 To ArchiveIndex
                If deviceInfos(deviceIndex).Devicename = ArchivedDeviceInfos(archiveIdx).Devicename Then
                    ' The whole archived record replaces the new one, including its
                    ' AllMyChannelsAreWorking value.
                    deviceInfos(deviceIndex) = ArchivedDeviceInfos(archiveIdx)
                    found = True
                    Exit For
                End If
            Next
            If Not found Then ConnectionMode = 0
        Next

        For varIndex As Integer = 1 To varCount
            Dim matched As Boolean = False
            For archiveVar As Integer = 1 To ArchiveCount
                If varLocations(varIndex).Devicename = ArchivedVariableLocations(archiveVar).Devicename And varLocations(varIndex).DLV.MemAddr = ArchivedVariableLocations(archiveVar).DLV.MemAddr Then
                    varLocations(varIndex).DLV.Value = ArchivedVariableLocations(archiveVar).DLV.Value
                    matched = True
                    Exit For
                End If
            Next
            If Not matched Then ConnectionMode = 0
        Next

        If ConnectionMode = 2 Then
            ' This reverse pass catches archived variables that the new list no longer has; it
            ' runs only while the mode is still 2.
            For archiveVar As Integer = 1 To ArchiveCount
                Dim present As Boolean = False
                For varIndex As Integer = 1 To varCount
                    If varLocations(varIndex).Devicename = ArchivedVariableLocations(archiveVar).Devicename And varLocations(varIndex).DLV.MemAddr = ArchivedVariableLocations(archiveVar).DLV.MemAddr Then
                        present = True
                        Exit For
                    End If
                Next
                If Not present Then ConnectionMode = 0
            Next
        End If

        If ConnectionMode = 2 Then
            ' Example: an archive with upper bound 12 and a new list with upper bound 10 is cut
            ' back to 10, and ArchiveCount takes varCount.
            If ArchivedVariableLocations.Length > varLocations.Length Then
                ReDim Preserve ArchivedVariableLocations(varLocations.Length - 1)
                ArchiveCount = varCount
            End If
            ' varLocations now refers to the archive array itself, and being ByRef it carries the
            ' caller's variable with it, as varCount does. deviceCount is passed by value, so only
            ' ErrorCount below sees ArchiveIndex.
            varLocations = ArchivedVariableLocations
            If ArchivedDeviceInfos.Length > deviceInfos.Length Then
                ReDim Preserve ArchivedDeviceInfos(deviceInfos.Length - 1)
                ArchiveIndex = deviceCount
            End If
            deviceInfos = ArchivedDeviceInfos
            varCount = ArchiveCount
            deviceCount = ArchiveIndex
        End If

        ' When the worker is busy nothing is published or queued, and the pending fields keep
        ' their earlier contents.
        If Not App.Devices.MdiController.MdiForm.GetSyncWorker().IsBusy Then
            PendingVarLocations = varLocations
            DeviceShortInfos = deviceInfos
            PendingCount = varCount
            ErrorCount = deviceCount
            ' IsCheckQueued is set before the worker starts; WaitForPendingCheck waits on this
            ' flag.
            IsCheckQueued = True
            App.Devices.MdiController.MdiForm.GetSyncWorker().RunWorkerAsync()
        End If
    End Sub

    ''' <summary>
    ''' Waits at most 2000 ms with polling paused, using Application.DoEvents to keep the UI message
    ''' loop running. Whether the flag cleared or time ran out, it is then forced to False and
    ''' PollingActive gets its saved value back.
    ''' </summary>
    Public Function WaitForPendingCheck() As Boolean
        Dim result As Boolean
        If IsCheckQueued Then
            Dim wasPolling As Boolean = ZenmeRix.MainModule.PollingActive
            ZenmeRix.MainModule.PollingActive = False
            Dim startTick As Long = My.Computer.Clock.TickCount
            Do
                If Not IsCheckQueued Then
                    Exit Do
                End If
                Application.DoEvents()
            Loop While My.Computer.Clock.TickCount - startTick < 2000
            IsCheckQueued = False
            ZenmeRix.MainModule.PollingActive = wasPolling
        End If
        Return result
    End Function

    ''' <summary>
    ''' Pushes each loaded form's updatable potentiometer values to their sliders; only slider IDs
    ''' below 7 are handled.
    ''' </summary>
    Public Sub UpdatePotentiometerValues()
        Dim maxValue As Double
        Dim rawValue As ULong
        Dim i As Integer
        Dim scaledValue As Double

        For i = 0 To UBound(AppState.DisplayState.FormStates)
            If AppState.DisplayState.FormStates(i).Loaded Then
                For Each this_guiobj As CtrlWinClass In AppState.DisplayState.ControlCache(i).Values
                    If this_guiobj.CtrlAggiornabile Then
                        If this_guiobj.tipo = MelriZa.CtrlTypeEnum.POTENZIOMETRO Then
                            If this_guiobj.PotSliderID < 7 Then
                                Dim k As Integer = App.Devices.MdiController.ServerNodes(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(this_guiobj, App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(this_guiobj.DbMisBasePuro_get).ElfOriented)
                                rawValue = this_guiobj.CustomDatoDefaultInBinario_positivo
                                ' maxValue is the largest number k bytes can hold: k = 2 gives
                                ' 256^2 - 1 = 65535.
                                maxValue = DeviceLink.DeviceLinkModule.RaiseToPower(256, CUShort(k)) - 1
                                If Not rawValue < 0 Then
                                    ' The raw binary default is scaled by the calibration module,
                                    ' then sent with its maximum and byte count.
                                    scaledValue = Access.PotentiometerCalibrationModule.GetCustomScaledValue(this_guiobj, rawValue)
                                    DeviceLink.DeviceLinkModule.SetScaledValue(this_guiobj.PotSliderID, maxValue, scaledValue, k)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Switches the device link. An enabled link is turned off and the potentiometers locked. A
    ''' disabled link is turned on only if no opened variable is duplicated and, where updatable
    ''' controls exist, the connection actually opens; then every loaded form is refreshed and the
    ''' potentiometers unlocked. Nothing happens while the stopwatch is recent.
    ''' </summary>
    Public Sub RunPeriodicUpdate()
        If App.Devices.MdiController.IsStopwatchRecent() Then Return
        ' IsRemoteSessionOpen is held False for the whole switch and restored at the end; the
        ' early return above leaves it untouched.
        Dim wasOpen As Boolean = App.Devices.MdiController.IsRemoteSessionOpen
        App.Devices.MdiController.IsRemoteSessionOpen = False
        ' A check queued by the sync path gets up to two seconds to finish before the link state
        ' changes.
        WaitForPendingCheck()
        If DeviceLink.DeviceLinkModule.LinkEnabled Then
            DeviceLink.DeviceLinkModule.LinkEnabled = False
            DeviceLink.DeviceLinkModule.ReconnectIfNeeded()
            ZenmeRix.MainModule.SetPotentiometerLocked()
        Else
            DeviceLink.DeviceLinkModule.ClearFrameReceived()
            If Access.PotentiometerCalibrationModule.HasDuplicateOpenedVariable() Then
                DeviceLink.DeviceLinkModule.LinkEnabled = False
                DeviceLink.DeviceLinkModule.ReconnectIfNeeded()
                ZenmeRix.MainModule.SetPotentiometerLocked()
                ' The warning appears only after the link has been left off and the potentiometers
                ' locked.
                Dialogs.CommonHelpers.ShowDataSetMessageBox(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.LanguageDataSet, App.Devices.MdiController.MenuDataSet, AppState.DisplayState.TitleText, MsgBoxStyle.Exclamation, 97, Nothing)
            Else
                DeviceLink.DeviceLinkModule.LinkEnabled = True
                DeviceLink.DeviceLinkModule.ReconnectIfNeeded()
                ' The link is turned back off when updatable controls exist but ReconnectIfNeeded
                ' left the connection closed.
                If DeviceLink.DeviceLinkModule.HasUpdatableControls() And Not DeviceLink.DeviceLinkModule.ConnectionOpen Then
                    DeviceLink.DeviceLinkModule.LinkEnabled = False
                    DeviceLink.DeviceLinkModule.ReconnectIfNeeded()
                    ZenmeRix.MainModule.SetPotentiometerLocked()
                Else
                    Dim lastForm As Short = CShort(UBound(AppState.DisplayState.FormStates))
                    For formIndex As Short = 0 To lastForm
                        If AppState.DisplayState.FormStates(formIndex).Loaded Then DeviceLink.DeviceLinkModule.RefreshWindowControls(formIndex)
                    Next
                    ZenmeRix.MainModule.SetPotentiometerUnlocked()
                End If
            End If
        End If
        App.Devices.MdiController.IsRemoteSessionOpen = wasOpen
    End Sub

End Module
End Namespace
