' Each polling cycle, this builds the set of device memory ranges to read from what is on screen,
' what is being logged and what the alarm check needs. It walks every loaded display form that is
' visible, logged, alarm-watched or force-refreshed. For each control enabled for communication,
' it decides from the control's sampling type and last read result whether to read it this cycle.
' It then resolves the control's address, adding the calibration offset in calibration mode, and
' queues the range into DeviceEntries through AppendDeviceRange, while totalbytestoberead keeps
' the running size. Logging trigger channels and due alarm channels are queued next, and when
' nothing was queued one device's static table is rechecked, at most once per second. Finally
' RebuildPollingLists receives the totals, entries and ChannelSlots, and per-device health is
' copied back, which can only clear the shared AllChannelsWorking flag.
Imports TalvaLor
Imports VallaLin
Imports ECTDbClassLibrary
Imports MelriZa
Imports MelriZa.DisplayFormStateClass
Imports MelriZa.MelriZaEnums
Imports GallaNor
Imports LandaVik
Imports LandaVik.LorneNex
Imports IxneLor

Namespace BitSequenceConversion
    Partial Module BitSequenceHelper
        ''' <summary>
        ''' This times the static table recheck and is shared by every device.
        ''' </summary>
        ''' <summary>
        ''' When set, every readable control is queued, bypassing the sampling and retry rules.
        ''' </summary>

        ''' <summary>
        ''' When set, sweeping and single-measurement variables are queued on every cycle, ignoring
        ''' their timing.
        ''' </summary>
        ''' <summary>
        ''' This is only ever cleared in this routine, never set True, so the caller must reset it
        ''' before each cycle for it to mean anything.
        ''' </summary>


        ''' <summary>
        ''' Legge gli ingressi
        ''' </summary>
        Public Sub RefreshDeviceValues(ByRef DeviceEntries As Dictionary(Of String, DeviceCacheEntry), ByRef ChannelSlots As ChannelSlot())

            'in questa funzione per ogni device attaccato legge tutte le variabili presenti in tutte le finestre a video.
            'Il criterio e' di cercare nella tabella statica delle letture i riferimenti alle variabili da leggere.
            'Poi interpreta una ad una tutte le variabili presenti nelle schermate e le aggiorna di conseguenza.

            'Legge tutti i device e tutte le variabili
            'Le xChannel sono gia' caricate ed inizializzate in precedenza. Ad ogni ciclo vanno solo selezionate e scorse

            'Legge in due fasi. Nella prima le variabili che influenzano la calibrazione hardware dei PAD, nella seconda tutte le altre
            Dim temporarypuro As String = ""
            ' Scratch outputs shared by every GetParametriPerLettura call below; each call's
            ' address and Length are used at once by the AppendDeviceRange that follows, so no
            ' value carries over between reference channels.
            Dim Length As Integer
            Dim HighPrioReadable As Boolean
            ' Reused for every reference channel and potentiometer breakpoint, so it must be read
            ' right after the call that fills it.
            Dim PriorityReferenceChannel As AddressS = New AddressS
            ' Running size of everything queued this cycle; it is changed only through the
            ' AppendDeviceRange calls, so zero after the loops means no read was queued.
            Dim totalbytestoberead As Integer = 0

            ' Cleared at the start of every cycle and set True again only when alarm channels are
            ' actually queued further down.
            App.Devices.MdiController.AlarmManager.WaitingForData = False
            totalbytestoberead = 0
            Dim xChannelIndex As Short
            ' The same index addresses FormStates, DisplayForms and ControlCache, so the three
            ' collections must stay parallel and at least as long as FormStates.
            For xChannelIndex = 0 To AppState.DisplayState.FormStates.GetUpperBound(0)

                ' Only loaded forms holding at least one object are considered. Such a form is
                ' read when its subtitle is empty or matches the active or hidden tab, when alarms
                ' run or are being configured, or when general logging covers an inactive logged
                ' form. Fixed-area logging covering an active logged form, or ForceRefresh, also
                ' qualifies it.
                If AppState.DisplayState.FormStates(xChannelIndex).Loaded And AppState.DisplayState.FormStates(xChannelIndex).QuantitaOggettiFinestra > 0 Then

                    'legge se e' in alarm code management oppure in logging oppure se e' richiesto il refresh forzato
                    If (AppState.DisplayState.DisplayForms(xChannelIndex).Subtitle = "" Or _
                    (AppState.DisplayState.DisplayForms(xChannelIndex).Subtitle = CalibrationOptions.ActiveTabTracker.GetActiveTabName()) Or _
                    (AppState.DisplayState.DisplayForms(xChannelIndex).Subtitle = ZenmeRix.MainModule.GetHiddenTabName()) Or _
                    (App.Devices.MdiController.AlarmManager.AlarmCheckIsRunning Or App.Devices.MdiController.AlarmManager.AlarmIsBeingConfigured) Or _
                    (DisplayLogging.LogManager.GeneralLogActive And AppState.DisplayState.FormStates(xChannelIndex).LogEnable And _
                    Not AppState.DisplayState.DisplayForms(xChannelIndex).IsActive) Or _
                        (DisplayLogging.LogManager.FixedAreaLogActive And AppState.DisplayState.FormStates(xChannelIndex).LogEnable And AppState.DisplayState.DisplayForms(xChannelIndex).IsActive) Or _
                        ForceRefresh) Then

                        ' Calibration pass: in calibration mode the PAD indicators' reference
                        ' channels are queued before the general pass below, which visits these
                        ' same controls again.
                        If AppState.DisplayState.FormStates(xChannelIndex).Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                            ' temporarypuro is not reset per control, so a control with an empty
                            ' device key reuses the key set by the previous control.
                            For Each winsCtrlClass As CtrlWinClass In AppState.DisplayState.ControlCache(xChannelIndex).Values
                                If winsCtrlClass.DbMisBasePuro_get <> "" Then
                                    temporarypuro = winsCtrlClass.DbMisBasePuro_get
                                    ' Adding the key here lets the indexer lookups below find an
                                    ' entry for this device.
                                    If Not DeviceEntries.ContainsKey(temporarypuro) Then DeviceEntries.Add(temporarypuro, Nothing)
                                End If

                                Select Case winsCtrlClass.tipo
                                    Case CtrlTypeEnum.CT_INDICATORE_PAD_X_2, CtrlTypeEnum.CT_INDICATORE_PAD_X

                                        Dim CalibrationArrayFound As Boolean
                                        ' The calibration array is looked up in the form given by
                                        ' the control's own windowindex, which can differ from
                                        ' xChannelIndex.
                                        Dim tmpCalibrationArray As Controllo_tipo_CalibrationArray = AppState.DisplayState.DisplayForms(winsCtrlClass.windowindex).GetCalibrationArrayControl(winsCtrlClass.MyKeyInCollection, CalibrationArrayFound)

                                        ' VB's And evaluates both sides, so Parola_Ok is read even
                                        ' when no animation is available.
                                        If tmpCalibrationArray.animation_is_available And AppState.DisplayState.FormStates(xChannelIndex).Base.Parola_Ok Then
                                            ' The entry is copied out, changed and stored back, so
                                            ' the dictionary holds the new FourthIndex whether
                                            ' DeviceCacheEntry is a structure or a class.
                                            Dim tmpEntry As DeviceCacheEntry = DeviceEntries(temporarypuro)
                                            tmpEntry.FourthIndex = AppState.DisplayState.DisplayForms(xChannelIndex).GetSlotValue(winsCtrlClass.CommIdListIndex)
                                            DeviceEntries(temporarypuro) = tmpEntry

                                            'la taratura e' unica per tutte le finestre nelle quali e' presente la variabile

                                            If AppState.DisplayState.FormStates(xChannelIndex).ReferenceChannel_VAR IsNot Nothing Then
                                                ' An empty TemporaryReferenceChannelID means no
                                                ' reference channel is configured, and the channel
                                                ' is neither queued nor zeroed.
                                                If AppState.DisplayState.FormStates(xChannelIndex).ReferenceChannel_VAR.TemporaryReferenceChannelID <> "" Then
                                                    ' When GetParametriPerLettura returns False the
                                                    ' channel's value is zeroed rather than left stale;
                                                    ' when it returns True its address and Length feed
                                                    ' the AppendDeviceRange call.
                                                    If AppState.DisplayState.FormStates(xChannelIndex).ReferenceChannel_VAR.GetParametriPerLettura(AppState.DisplayState.IsTooltipShown, PriorityReferenceChannel, Length, HighPrioReadable) Then
                                                        ' Reference channels are queued under the form's
                                                        ' Base.Devicename, not under the control's device
                                                        ' key temporarypuro.
                                                        AppendDeviceRange(DeviceEntries, AppState.DisplayState.FormStates(xChannelIndex).Base.Devicename, AppState.DisplayState.ColumnInfos, totalbytestoberead, PriorityReferenceChannel.ReadOnlyAddressValue, Length)
                                                    Else
                                                        AppState.DisplayState.FormStates(xChannelIndex).ReferenceChannel_VAR.AzzeraValore()
                                                    End If
                                                End If
                                            End If
                                            ' Breakpoint 1 follows exactly the same queue-or-zero
                                            ' rule as the VAR reference channel above.
                                            If AppState.DisplayState.FormStates(xChannelIndex).ReferenceChannel_BP1 IsNot Nothing Then
                                                If AppState.DisplayState.FormStates(xChannelIndex).ReferenceChannel_BP1.TemporaryReferenceChannelID <> "" Then
                                                    If AppState.DisplayState.FormStates(xChannelIndex).ReferenceChannel_BP1.GetParametriPerLettura(AppState.DisplayState.IsTooltipShown, PriorityReferenceChannel, Length, HighPrioReadable) Then
                                                        AppendDeviceRange(DeviceEntries, AppState.DisplayState.FormStates(xChannelIndex).Base.Devicename, AppState.DisplayState.ColumnInfos, totalbytestoberead, PriorityReferenceChannel.ReadOnlyAddressValue, Length)
                                                    Else
                                                        AppState.DisplayState.FormStates(xChannelIndex).ReferenceChannel_BP1.AzzeraValore()
                                                    End If
                                                End If
                                            End If

                                            ' Breakpoint 2 follows the same rule; all three
                                            ' channels share the single calibration of this
                                            ' variable across every window that shows it.
                                            If AppState.DisplayState.FormStates(xChannelIndex).ReferenceChannel_BP2 IsNot Nothing Then
                                                If AppState.DisplayState.FormStates(xChannelIndex).ReferenceChannel_BP2.TemporaryReferenceChannelID <> "" Then
                                                    If AppState.DisplayState.FormStates(xChannelIndex).ReferenceChannel_BP2.GetParametriPerLettura(AppState.DisplayState.IsTooltipShown, PriorityReferenceChannel, Length, HighPrioReadable) Then
                                                        AppendDeviceRange(DeviceEntries, AppState.DisplayState.FormStates(xChannelIndex).Base.Devicename, AppState.DisplayState.ColumnInfos, totalbytestoberead, PriorityReferenceChannel.ReadOnlyAddressValue, Length)
                                                    Else
                                                        AppState.DisplayState.FormStates(xChannelIndex).ReferenceChannel_BP2.AzzeraValore()
                                                    End If
                                                End If
                                            End If
                                        End If
                                End Select
                            Next
                        End If

                        ' General pass over every control of the form, in every communication
                        ' mode.
                        For Each CtrlWinClass_var As CtrlWinClass In AppState.DisplayState.ControlCache(xChannelIndex).Values
                            If CtrlWinClass_var.AbilitatoAllaComunicazione Then
                                If CtrlWinClass_var.DbMisBasePuro_get <> "" Then
                                    temporarypuro = CtrlWinClass_var.DbMisBasePuro_get
                                    ' The key is added even if the control is not read this cycle,
                                    ' so the device still takes part in the static table recheck
                                    ' and health update at the end.
                                    If Not DeviceEntries.ContainsKey(temporarypuro) Then DeviceEntries.Add(temporarypuro, Nothing)
                                End If

                                ' Slot check first, then the device's static table start address;
                                ' a device whose table address is not OK marks the whole form as
                                ' failing.
                                If AppState.DisplayState.DisplayForms(xChannelIndex).IsSlotEnabled(CtrlWinClass_var.CommIdListIndex) Then
                                    'controlla che non sia in overrun

                                    If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(CtrlWinClass_var.DbMisBasePuro_get).StaticTableStartAddress.IsOK Then
                                        ' Reset first so that a control skipped this cycle is not
                                        ' left flagged from a previous one.
                                        CtrlWinClass_var.DaRefreshareInQuestoGiro = False

                                        ' Only continuous-read controls get a timing decision; for
                                        ' the others this stays False, and they are read only
                                        ' after a failed read or under ForceRefresh.
                                        Dim TimeToQueryDevice As Boolean = False
                                        If CtrlWinClass_var.LetturaContinua Then
                                            Select Case CtrlWinClass_var.SamplingType
                                                Case SAMPLINGTYPE.SWEEPINGTYPE
                                                    If IsBusyCheckEnabled Then
                                                        TimeToQueryDevice = True
                                                    ElseIf CtrlWinClass_var.MinimumSamplingIntervalInSeconds >= 0 Then
                                                        ' Masking with &HFFFFFFFF keeps the millisecond gap
                                                        ' in the unsigned 32-bit range across a TickCount
                                                        ' wrap. If LatestReadTime held 2147483000 and
                                                        ' TickCount has wrapped to -2147483000, the raw
                                                        ' difference is -4294966000, and masking gives 1296
                                                        ' ms, or 1.296 s.
                                                        Dim tickdiff As Double = ((CLng(Environment.TickCount) - CtrlWinClass_var.LatestReadTime) And &HFFFFFFFFL) / 1000
                                                        ' Strictly greater: with an interval of 1 s, a gap
                                                        ' of exactly 1.000 s waits for the next cycle, while
                                                        ' 1.296 s queues the read.
                                                        If tickdiff > CtrlWinClass_var.MinimumSamplingIntervalInSeconds Then
                                                            TimeToQueryDevice = True
                                                        End If
                                                    End If
                                                ' Continuous measurement is queued on every cycle
                                                ' that reaches here.
                                                Case SAMPLINGTYPE.CONTINUOUSMEASUREMENT
                                                    'legge sempre
                                                    TimeToQueryDevice = True
                                                ' A single measurement is read once: a
                                                ' LatestReadTime of 0 means it has never been read.
                                                ' After the first read it returns only if a read
                                                ' fails or ForceRefresh is set.
                                                Case SAMPLINGTYPE.SINGLEMEASUREMENT
                                                    'se e' la prima volta che legge questa variabile
                                                    If IsBusyCheckEnabled Then
                                                        TimeToQueryDevice = True
                                                    Else
                                                        If CtrlWinClass_var.LatestReadTime = 0 Then TimeToQueryDevice = True
                                                    End If
                                            End Select
                                        End If


                                        ' A failed last read always forces a retry. For example, a
                                        ' sweeping control read 0.4 s ago with a 1 s interval and
                                        ' a successful last result is skipped this cycle.
                                        If Not CtrlWinClass_var.RisultatoUltimaLettura Or TimeToQueryDevice Or ForceRefresh Then
                                            CtrlWinClass_var.DaRefreshareInQuestoGiro = True
                                        Else
                                        End If

                                        If CtrlWinClass_var.DaRefreshareInQuestoGiro Then

                                            ' The slot value of the control's CommIdListIndex
                                            ' becomes the device entry's FourthIndex, so the last
                                            ' control queued for a device this cycle decides it.
                                            Dim tmpEntry As DeviceCacheEntry = DeviceEntries(temporarypuro)
                                            tmpEntry.FourthIndex = AppState.DisplayState.DisplayForms(xChannelIndex).GetSlotValue(CtrlWinClass_var.CommIdListIndex)
                                            DeviceEntries(temporarypuro) = tmpEntry

                                            'DETERMINA IN QUALE MEMORIA LEGGERE IL VALORE, QUELLO DI CALIBRAZIONE O QUELLO DI LETTURA

                                            Dim Address As AddressS = New AddressS
                                            ' Calibration mode reads from calibration memory, so
                                            ' the address is rebuilt from GetControlAddress plus
                                            ' the variable's CalibrationOffset instead of the
                                            ' stored reading address.
                                            If AppState.DisplayState.FormStates(xChannelIndex).Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                                                '08/09/2009 previsto la possibilita' della presenza di piu' MISBAS nella stessa finestra che possono essere letti quindi 
                                                'in scrittura ed essere scritte in fase di calibrazione.
                                                Dim AddressForReadingInWriting As AddressS = New AddressS
                                                Dim IsDeviceWritable As Boolean = False
                                                AddressForReadingInWriting = GetControlAddress(CtrlWinClass_var, IsDeviceWritable)
                                                If AddressForReadingInWriting.IsOK Then
                                                    ' For example, a base address of 4096 with a
                                                    ' CalibrationOffset of 256 reads from 4352.
                                                    Address.SetAddress(AddressForReadingInWriting.ReadOnlyAddressValue + CtrlWinClass_var.VarAddressAndSize.VarSource.CalibrationOffset)
                                                    ' The calibration address is written back into the
                                                    ' variable source for the current tooltip state, so
                                                    ' the stored address now matches what is read.
                                                    CtrlWinClass_var.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown) = Address.Clone
                                                End If

                                            Else
                                                ' Outside calibration, the stored full address is
                                                ' used, selected by the current tooltip state.
                                                Address = CtrlWinClass_var.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown)
                                            End If


                                            'LEGGE LA VARIABILE. Attenzione che il valore della variabile va sempre in qualche modo normalizzato rispetto al valore che ha il parametro

                                            If Address.IsOK Then

                                                ' PAD indicators queue no range in this branch; in
                                                ' calibration mode their reads come from the
                                                ' reference channels queued in the first pass.
                                                Select Case CtrlWinClass_var.tipo
                                                    Case CtrlTypeEnum.CT_INDICATORE_PAD_X_2, CtrlTypeEnum.CT_INDICATORE_PAD_X
                                                        'se l'indicazione di comunicazione in FAIL e' active non rilegge il campo

                                                        If AppState.DisplayState.FormStates(xChannelIndex).ComunicazioneInFail Then
                                                            ' While the form is marked as failing, the indicator
                                                            ' is only redrawn through PlaceControl and its field
                                                            ' is not read again.
                                                            AppState.DisplayState.DisplayForms(xChannelIndex).PlaceControl(True, CtrlWinClass_var, -1, False, True, True, False)
                                                        Else
                                                            If CtrlWinClass_var.DaRefreshareInQuestoGiro Then
                                                                Dim PadArrayFound As Boolean
                                                                Dim tmpCalibrationArray As Controllo_tipo_CalibrationArray = AppState.DisplayState.DisplayForms(CtrlWinClass_var.windowindex).GetCalibrationArrayControl(CtrlWinClass_var.MyKeyInCollection, PadArrayFound)
                                                                ' This caps stability at level 2: a level of 3
                                                                ' becomes 2, while 0 or 1 is kept.
                                                                If Not (tmpCalibrationArray.Stability < 2) Then
                                                                    tmpCalibrationArray.Stability = CType(2, ArrayStabilitylevels)
                                                                End If
                                                            End If

                                                        End If
                                                    Case CtrlTypeEnum.CT_EXPORT
                                                        ' Export controls are read only on a frozen form or
                                                        ' when export is authorized.
                                                        If AppState.DisplayState.FormStates(xChannelIndex).Frozen Or hMt90rerO9e4DGddxWvK.ManageAuthorizations.CanExportData Then
                                                            If Address.IsOK And Not CtrlWinClass_var.VarAddressAndSize.VarSource.Illeggibile Then
                                                                AppendDeviceRange(DeviceEntries, temporarypuro, AppState.DisplayState.ColumnInfos, totalbytestoberead, Address.ReadOnlyAddressValue, CtrlWinClass_var.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown))
                                                            End If
                                                        End If
                                                    Case Else
                                                        ' And binds tighter than Or, so this reads as Frozen
                                                        ' Or (not mail) Or (mail And CanSendMail): every
                                                        ' non-mail control passes, and mail controls need a
                                                        ' frozen form or mail authorization.
                                                        If AppState.DisplayState.FormStates(xChannelIndex).Frozen Or Not (CtrlWinClass_var.tipo = CtrlTypeEnum.CT_MAIL) Or CtrlWinClass_var.tipo = CtrlTypeEnum.CT_MAIL And hMt90rerO9e4DGddxWvK.ManageAuthorizations.CanSendMail Then

                                                            If Address.IsOK And Not CtrlWinClass_var.VarAddressAndSize.VarSource.Illeggibile Then

                                                                ' Bus inputs first load the parameters of the device
                                                                ' named by their window title; this runs before the
                                                                ' Parola_Ok test below.
                                                                If CtrlWinClass_var.tipo = CtrlTypeEnum.CT_BUS_INPUT Then
                                                                    Dim bus As String = ControlConfiguration.CalibrationWindowLoader.GetWindowTitle(CtrlWinClass_var)
                                                                    Dim itsalive As Boolean = False
                                                                    LoadDeviceParameters(CtrlWinClass_var.windowindex, bus, itsalive)
                                                                End If

                                                                ' A bus input is queued only when the form's
                                                                ' Parola_Ok holds; every other control type is
                                                                ' queued unconditionally here.
                                                                If (CtrlWinClass_var.tipo = CtrlTypeEnum.CT_BUS_INPUT And AppState.DisplayState.FormStates(xChannelIndex).Base.Parola_Ok) Or Not (CtrlWinClass_var.tipo = CtrlTypeEnum.CT_BUS_INPUT) Then
                                                                    'l'indirizzo mi permette di identificare il device 
                                                                    AppendDeviceRange(DeviceEntries, temporarypuro, AppState.DisplayState.ColumnInfos, totalbytestoberead, Address.ReadOnlyAddressValue, CtrlWinClass_var.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown))
                                                                End If

                                                                'lo score non e' un errore ma e' solo la mancanza della risposta alla domanda.
                                                                'pertanto la variabile che aveva gia' uno score > 1 non deve essere invalidata.

                                                                If CtrlWinClass_var.tipo = CtrlTypeEnum.CT_POTENZIOMETRO Then
                                                                    Dim PotentiometerFound As Boolean
                                                                    ' Potentiometer breakpoints are queued under the
                                                                    ' control's own device key, unlike the calibration
                                                                    ' pass, which uses the form's device name; nothing
                                                                    ' is queued if the potentiometer is not found.
                                                                    Dim CWP As Controllo_tipo_potenziometro = AppState.DisplayState.DisplayForms(CtrlWinClass_var.windowindex).GetPotentiometerControl(CtrlWinClass_var.MyKeyInCollection, PotentiometerFound)
                                                                    If PotentiometerFound Then
                                                                        ' An empty breakpoint ID skips that breakpoint, and
                                                                        ' a False result from GetParametriPerLettura queues
                                                                        ' nothing, without zeroing any value.
                                                                        If CWP.BreakPoint1_ReferenceChannel.TemporaryReferenceChannelID <> "" Then
                                                                            If (CWP.BreakPoint1_ReferenceChannel.GetParametriPerLettura(AppState.DisplayState.IsTooltipShown, PriorityReferenceChannel, Length, HighPrioReadable)) Then
                                                                                AppendDeviceRange(DeviceEntries, temporarypuro, AppState.DisplayState.ColumnInfos, totalbytestoberead, PriorityReferenceChannel.ReadOnlyAddressValue, Length)
                                                                            End If
                                                                        End If
                                                                        If CWP.BreakPoint2_ReferenceChannel.TemporaryReferenceChannelID <> "" Then
                                                                            If (CWP.BreakPoint2_ReferenceChannel.GetParametriPerLettura(AppState.DisplayState.IsTooltipShown, PriorityReferenceChannel, Length, HighPrioReadable)) Then
                                                                                AppendDeviceRange(DeviceEntries, temporarypuro, AppState.DisplayState.ColumnInfos, totalbytestoberead, PriorityReferenceChannel.ReadOnlyAddressValue, Length)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If

                                                            Else
                                                            End If
                                                        End If

                                                End Select

                                                ' A valid address clears the form's failure flag
                                                ' even when the type rules above queued nothing.
                                                AppState.DisplayState.FormStates(xChannelIndex).ComunicazioneInFail = False

                                            Else
                                                ' A missing address marks the form as failing and
                                                ' also clears the global AllChannelsWorking flag.
                                                AppState.DisplayState.FormStates(xChannelIndex).ComunicazioneInFail = True

                                                'c'e' un device bloccato e di conseguenza non esegue il restart.

                                                AllChannelsWorking = False
                                            End If


                                        End If
                                    Else
                                        ' A bad static table address marks only the form as
                                        ' failing; AllChannelsWorking is not touched on this path.
                                        AppState.DisplayState.FormStates(xChannelIndex).ComunicazioneInFail = True
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            ' e' indispensabile per inizializzare la collection a blocchetti
            Dim AtLeastOneLoggingChannels As Boolean = False
            ' Logging and alarm channels are queued only if some log is active, the alarm check
            ' runs or is being configured, or SpareFlag is set.
            If DisplayLogging.LogManager.GeneralLogActive = True Or _
            DisplayLogging.LogManager.FixedAreaLogActive = True Or _
            (App.Devices.MdiController.AlarmManager.AlarmCheckIsRunning Or App.Devices.MdiController.AlarmManager.AlarmIsBeingConfigured) Or DisplayLogging.LogManager.SpareFlag = True Then AtLeastOneLoggingChannels = True

            ' Logged channels are queued every cycle, independent of which forms passed the
            ' visibility test above.
            If AtLeastOneLoggingChannels Then
                If Not DisplayLogging.LogManager.GeneralLog Is Nothing Then
                    If DisplayLogging.LogManager.GeneralLog.triggerModeLogging.Enabled = True Then
                        'Legge sempre perche' e' indispensabile per la gestione dei record
                        Dim channel As TalvaLor.OnTheFlyChannel
                        ' Item throws for a missing key, so each channel's device name must be
                        ' present in DeviceEntries after its AppendDeviceRange call.
                        For Each channel In DisplayLogging.LogManager.GeneralLog.triggerModeLogging.channelList
                            AppendDeviceRange(DeviceEntries, channel.GetDeviceName(), AppState.DisplayState.ColumnInfos, totalbytestoberead, channel.GetFullAddress.ReadOnlyAddressValue, channel.GetNBytes())
                            'if this DevId var is not set (is zero) then init it with the DEVID of the device for that channel
                            If DeviceEntries.Item(channel.GetDeviceName()).FourthIndex = 0 Then
                                ' Only a zero FourthIndex is replaced with the id from
                                ' DeviceXmlStore, so an index already set by a form pass is kept.
                                Dim tmpRc As DeviceCacheEntry = DeviceEntries.Item(channel.GetDeviceName())
                                tmpRc.FourthIndex = App.Devices.MdiController.DeviceXmlStore.GetDevice_App_CANK_Applied_Id_ANY_From_DeviceKey(channel.GetDeviceName())
                                DeviceEntries.Item(channel.GetDeviceName()) = tmpRc
                            End If
                        Next
                    End If
                    ' Alternative-interval channels get the same queue-and-fill treatment as the
                    ' trigger-mode list.
                    If DisplayLogging.LogManager.GeneralLog.triggerModeAlternativeInterval.Enabled = True Then
                        Dim channel As TalvaLor.OnTheFlyChannel
                        For Each channel In DisplayLogging.LogManager.GeneralLog.triggerModeAlternativeInterval.channelList
                            AppendDeviceRange(DeviceEntries, channel.GetDeviceName(), AppState.DisplayState.ColumnInfos, totalbytestoberead, channel.GetFullAddress.ReadOnlyAddressValue, channel.GetNBytes())
                            'if this DevId var is not set (is zero) then init it with the DEVID of the device for that channel
                            If DeviceEntries.Item(channel.GetDeviceName()).FourthIndex = 0 Then
                                Dim tmpRc As DeviceCacheEntry = DeviceEntries.Item(channel.GetDeviceName())
                                tmpRc.FourthIndex = App.Devices.MdiController.DeviceXmlStore.GetDevice_App_CANK_Applied_Id_ANY_From_DeviceKey(channel.GetDeviceName())
                                DeviceEntries.Item(channel.GetDeviceName()) = tmpRc
                            End If
                        Next
                    End If
                End If

                ' The fixed-area log repeats the same two channel lists and the same FourthIndex
                ' fill as the general log.
                If Not DisplayLogging.LogManager.FixedAreaLog Is Nothing Then
                    If DisplayLogging.LogManager.FixedAreaLog.triggerModeLogging.Enabled = True Then
                        'Legge sempre perche' e' indispensabile per la gestione dei record
                        Dim channel As TalvaLor.OnTheFlyChannel
                        For Each channel In DisplayLogging.LogManager.FixedAreaLog.triggerModeLogging.channelList
                            AppendDeviceRange(DeviceEntries, channel.GetDeviceName(), AppState.DisplayState.ColumnInfos, totalbytestoberead, channel.GetFullAddress.ReadOnlyAddressValue, channel.GetNBytes())
                            'if this DevId var is not set (is zero) then init it with the DEVID of the device for that channel
                            If DeviceEntries.Item(channel.GetDeviceName()).FourthIndex = 0 Then
                                Dim tmpRc As DeviceCacheEntry = DeviceEntries.Item(channel.GetDeviceName())
                                tmpRc.FourthIndex = App.Devices.MdiController.DeviceXmlStore.GetDevice_App_CANK_Applied_Id_ANY_From_DeviceKey(channel.GetDeviceName())
                                DeviceEntries.Item(channel.GetDeviceName()) = tmpRc
                            End If
                        Next
                    End If
                    If DisplayLogging.LogManager.FixedAreaLog.triggerModeAlternativeInterval.Enabled = True Then
                        Dim channel As TalvaLor.OnTheFlyChannel
                        For Each channel In DisplayLogging.LogManager.FixedAreaLog.triggerModeAlternativeInterval.channelList
                            AppendDeviceRange(DeviceEntries, channel.GetDeviceName(), AppState.DisplayState.ColumnInfos, totalbytestoberead, channel.GetFullAddress.ReadOnlyAddressValue, channel.GetNBytes())
                            'if this DevId var is not set (is zero) then init it with the DEVID of the device for that channel
                            If DeviceEntries.Item(channel.GetDeviceName()).FourthIndex = 0 Then
                                Dim tmpRc As DeviceCacheEntry = DeviceEntries.Item(channel.GetDeviceName())
                                tmpRc.FourthIndex = App.Devices.MdiController.DeviceXmlStore.GetDevice_App_CANK_Applied_Id_ANY_From_DeviceKey(channel.GetDeviceName())
                                DeviceEntries.Item(channel.GetDeviceName()) = tmpRc
                            End If
                        Next
                    End If
                End If

                ' Unlike the logging channels, alarm channels are queued only when the check
                ' interval has elapsed or the alarm is being configured.
                If App.Devices.MdiController.AlarmManager.AlarmCheckIsRunning Or App.Devices.MdiController.AlarmManager.AlarmIsBeingConfigured Then
                    Dim DateTimeNow As DateTime = Now()
                    ' For example, with CheckInterval 5 and a last check 6.2 s ago, 6.2 > 5 queues
                    ' the alarm channels; at 4.8 s they wait.
                    Dim timeDiffInSeconds As Double = (DateTimeNow - App.Devices.MdiController.AlarmManager.LastCheckTime).TotalSeconds
                    ' Configuring an alarm bypasses the interval, so alarm channels are read on
                    ' every cycle during configuration.
                    If timeDiffInSeconds > App.Devices.MdiController.AlarmManager.CheckInterval Or App.Devices.MdiController.AlarmManager.AlarmIsBeingConfigured Then
                        'Puo' leggere. E' il suo turno. 
                        'scorro tutte le variabili dei device caricati

                        Dim channel As TalvaLor.OnTheFlyChannel
                        For Each channel In App.Devices.MdiController.AlarmManager.alarmTrigger.channelList
                            AppendDeviceRange(DeviceEntries, channel.GetDeviceName(), AppState.DisplayState.ColumnInfos, totalbytestoberead, channel.GetFullAddress.ReadOnlyAddressValue, channel.GetNBytes())
                            'if this DevId var is not set (is zero) then init it with the DEVID of the Alarm for that channel
                            If DeviceEntries.Item(channel.GetDeviceName()).FourthIndex = 0 Then
                                Dim tmpRc As DeviceCacheEntry = DeviceEntries.Item(channel.GetDeviceName())
                                tmpRc.FourthIndex = App.Devices.MdiController.DeviceXmlStore.GetDevice_App_CANK_Applied_Id_ANY_From_DeviceKey(channel.GetDeviceName())
                                DeviceEntries.Item(channel.GetDeviceName()) = tmpRc
                            End If
                        Next

                        ' LastCheckTime moves only when channels are actually queued, so the
                        ' interval is measured from the last real alarm read.
                        App.Devices.MdiController.AlarmManager.LastCheckTime = DateTimeNow


                        ' This tells the alarm manager that fresh data was requested in this
                        ' cycle; it stays False in every other cycle.
                        App.Devices.MdiController.AlarmManager.WaitingForData = True
                    End If
                End If
            End If

            'legge tutti i device attaccati allo strumento
            If totalbytestoberead = 0 Then
                ' With nothing queued, the cycle is used instead to recheck the static table
                ' address of known devices whose address is currently OK.
                For Each DeviceKey_string As String In App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR.Keys
                    If DeviceEntries.ContainsKey(DeviceKey_string) Then
                        If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceKey_string).StaticTableStartAddress.IsOK Then
                            ' The stopwatch is shared and restarted inside the loop, so at most
                            ' one device is rechecked per second. For example, with three eligible
                            ' devices and 1200 ms elapsed, the first is rechecked and the other
                            ' two wait for later cycles.
                            If PollStopwatch.ElapsedMilliseconds > 1000 Then
                                PollStopwatch.Restart()
                                ' The freshly read start address replaces the stored one, so on
                                ' later cycles the check at the top of the control loop sees a
                                ' failing table and marks the device's forms as failing.
                                App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceKey_string).StaticTableStartAddress = App.Devices.MdiController.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(True, DeviceKey_string, True, False)
                                If Not App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceKey_string).StaticTableStartAddress.IsOK Then
                                    ' A failed recheck marks the device and the global flag as not
                                    ' working; a successful one changes neither flag.
                                    App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceKey_string).DevIDVar_AllMyChannelsAreWorking = False
                                    AllChannelsWorking = False
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            ' Runs on every cycle, even when nothing was queued, with the final byte total, the
            ' entries and ChannelSlots.
            RebuildPollingLists(totalbytestoberead, DeviceEntries, ChannelSlots)
            For Each DeviceKey_string As String In App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR.Keys
                If DeviceEntries.ContainsKey(DeviceKey_string) Then
                    ' Only entries with a ThirdIndex above zero update their device's health flag;
                    ' devices without one keep the value from earlier cycles.
                    If DeviceEntries.Item(DeviceKey_string).ThirdIndex > 0 Then
                        ' A device's IsEnabled becomes its all-channels-working flag, and any
                        ' False result also clears the global AllChannelsWorking, which this
                        ' routine never sets True.
                        App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceKey_string).DevIDVar_AllMyChannelsAreWorking = DeviceEntries.Item(DeviceKey_string).IsEnabled
                        If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceKey_string).DevIDVar_AllMyChannelsAreWorking = False Then
                            AllChannelsWorking = False
                        End If
                    End If
                End If
            Next
        End Sub

    End Module
End Namespace
