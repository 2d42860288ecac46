' Reads fresh values for the controls whose forms pass a visibility, alarm or logging filter, and
' stores each control's hex text, numeric values, representability and last-read result.
' RefreshDeviceValues first builds a per-cycle dictionary of device entries and a ChannelSlot
' array. Every later read goes through TryFillDeviceValues against that snapshot into one shared
' byte buffer, so each consumer converts the bytes before the next read. Outcomes reach the rest
' of the program through RecordReadResult and the form's NotifyReadOk or NotifyReadFailed.
' Failures also clear the module-level AllChannelsWorking and the device's
' DevIDVar_AllMyChannelsAreWorking on ServerNodes(0). After each read attempt on the main path,
' UpdateValueFromBits rebuilds bit-sequence values from the new data.
Imports AppState
Imports App.Devices
Imports DisplayLogging

Namespace BitSequenceConversion
    Partial Module BitSequenceHelper
        ''' <summary>
        ''' One polling cycle. It reads and converts every eligible channel, then updates
        ''' potentiometer references and side tables. After that it reads the logging and alarm
        ''' trigger channels, then the form-level calibration references, and finally the
        ''' calibration arrays. All later passes use the device snapshot taken at the start.
        ''' </summary>
        Public Sub PollAllChannels()

            ' Out flag from GetPotentiometerControl in the read path; the potentiometer's
            ' reference channels are touched only when the lookup sets it True.
            Dim Reading_value As Boolean
            ' Separate out flag for the potentiometer lookup made after a failed read, so that
            ' lookup does not depend on Reading_value from the read path.
            Dim Reading_value_lastfail As Boolean
            ' Out flag for the potentiometer lookup made after a successful read; it decides
            ' whether the linked-table reload below may run.
            Dim Reading_value_lastok As Boolean
            ' True when any log, alarm activity or SpareFlag needs the trigger channels read after
            ' the main loop.
            Dim Reading_logging As Boolean
            ' Counts read attempts in this cycle. It goes up by one for each attempt, or by size /
            ' 8 for the raw-hex type, and it counts failures as well as successes.
            Dim i_cyclecounter_read As Short

            ' Filled once per cycle by RefreshDeviceValues. The key is the device name returned by
            ' DbMisBasePuro_get, and each entry's IsEnabled gates whether that device's channels
            ' are read.
            Dim obj_mydeviceinfosbuilist As New Dictionary(Of String, DeviceCacheEntry)

            ' Passed together with the device dictionary to RefreshDeviceValues and to every
            ' TryFillDeviceValues call, so both describe the same snapshot.
            Dim liveData() As ChannelSlot
            ReDim liveData(0)
            ' buf starts empty and is the one scratch buffer for every read in this method. Each
            ' TryFillDeviceValues call refills it, so all conversions of a channel must finish
            ' before the next read, including the potentiometer reference reads that follow the
            ' main value.
            Dim buf() As Byte
            ' ReDim with an upper bound of -1 gives a zero-length array rather than Nothing, so
            ' the first TryFillDeviceValues call gets a real array to fill.
            ReDim buf(-1)

            ' Set per control from DbMisBasePuro_get, and reused for that control's potentiometer
            ' reference reads so they hit the same device as the main value.
            Dim Devicename As String
            ' Result of the latest main-value TryFillDeviceValues call; it decides between the
            ' success branch and the failure branch of each read.
            Dim myres As Boolean

            ' One window's controls keyed by Integer; the outer loop walks one such dictionary per
            ' window held in ControlCache.
            Dim xobj_mydeviceinfosbuilist As Dictionary(Of Integer, VallaLin.CtrlWinClass)
            Dim c As VallaLin.CtrlWinClass
            ' Integer value decoded from buf by GeneralReadDataFromBuffer; it is copied into
            ' Valore_ULONG_DaDevice in the Case Else conversions.
            Dim vardtb As ULong
            ' Declared at method level, so it is not reset between controls and is shared by every
            ' buffer decode that receives it.
            Dim Myvariablethisvariablevarus As Boolean
            ' Passed as the byte-order argument of the hex conversion in the MEMDUMP paths, where
            ' it is set to False just before each use.
            Dim RdOk As Boolean
            ' A Short, so the CShort conversion of the channel size can overflow where the other
            ' paths pass the size as returned by CustomSize.
            Dim lunghezzastringa As Short
            ' Address filled by GetParametriPerLettura for a potentiometer breakpoint reference
            ' and then passed, as its read-only address value, to TryFillDeviceValues.
            Dim readheader As GallaNor.AddressS
            ' Byte count for a potentiometer reference read, set by GetParametriPerLettura
            ' together with readheader.
            Dim readrize As Integer
            Dim StartAddr As Boolean
            ' Reused for the read-path lookup and for both result-check lookups, each time from
            ' GetPotentiometerControl with the control's own key.
            Dim potenziometro As MelriZa.Controllo_tipo_potenziometro
            ' Byte count for the form-level VAR, BP1 and BP2 reference reads in the first
            ' calibration pass.
            Dim readrize_collegata1 As Integer
            ' Passed to GetParametriPerLettura for the form-level references, in the same position
            ' as StartAddr for the potentiometer breakpoints.
            Dim TemporaryStartTime As Boolean

            ' A Short that holds the current control's window during the main loop and then serves
            ' as the loop index over FormStates in both calibration passes.
            Dim windowindex As Short

            ' Reset once per cycle. The failure paths of the main loop clear it, together with the
            ' device's DevIDVar_AllMyChannelsAreWorking. The reference, trigger and calibration
            ' reads below never touch it.
            AllChannelsWorking = True
            ' The device dictionary starts empty and is filled here, together with liveData,
            ' before any read. Every TryFillDeviceValues call below works against this same
            ' snapshot. A device missing from it fails the ContainsKey test, and its channels get
            ' no new result this cycle.
            RefreshDeviceValues(obj_mydeviceinfosbuilist, liveData)

            ' One control dictionary per window. Each control carries its own windowindex into
            ' DisplayForms and FormStates, and that index must be valid in both.
            For Each xobj_mydeviceinfosbuilist In DisplayState.ControlCache.Values

                ' c is declared at method level, so after the loops it still refers to the last
                ' control visited; the calibration passes assign it again before using it.
                For Each c In xobj_mydeviceinfosbuilist.Values

                    ' Taken from the control, not from the position of its dictionary in
                    ' ControlCache, so every form lookup in the main loop uses the control's own
                    ' window.
                    windowindex = c.windowindex

                    ' VB Or and And do not short-circuit, and And binds tighter than Or. Each
                    ' logging term therefore reads as (log active And LogEnable And fixed-area
                    ' test), and every term is evaluated for every control, including both tab
                    ' name lookups. A control is read when its form has an empty caption or is the
                    ' active or hidden tab, while an alarm check runs or is being configured, when
                    ' the matching log is active for a form with LogEnable, or on ForceRefresh.
                    ' FormStates.Loaded is not checked here, unlike in the two calibration passes
                    ' below.
                    If DisplayState.DisplayForms(windowindex).Subtitle = "" _
                        Or DisplayState.DisplayForms(windowindex).Subtitle = CalibrationOptions.ActiveTabTracker.GetActiveTabName() _
                        Or DisplayState.DisplayForms(windowindex).Subtitle = ZenmeRix.MainModule.GetHiddenTabName() _
                        Or (MdiController.AlarmManager.AlarmCheckIsRunning Or MdiController.AlarmManager.AlarmIsBeingConfigured) _
                        Or LogManager.GeneralLogActive And DisplayState.FormStates(windowindex).LogEnable And Not DisplayState.DisplayForms(windowindex).IsFixedArea _
                        Or LogManager.FixedAreaLogActive And DisplayState.FormStates(windowindex).LogEnable And DisplayState.DisplayForms(windowindex).IsFixedArea _
                        Or ForceRefresh Then

                        ' The channel's device name is also used for its potentiometer reference
                        ' reads below.
                        Devicename = c.DbMisBasePuro_get

                        ' And does not short-circuit, so AbilitatoAllaComunicazione is evaluated
                        ' even for unknown devices. This If has no Else. A channel whose device is
                        ' not in the snapshot, or that is not enabled for communication, gets
                        ' neither RecordReadResult nor a device flag change, and the check further
                        ' down sees its previous RisultatoUltimaLettura.
                        If obj_mydeviceinfosbuilist.ContainsKey(c.DbMisBasePuro_get) And c.AbilitatoAllaComunicazione Then

                            ' The flag for the channel's command index on its form decides whether
                            ' the channel is polled. When it is off, the Else at the end of this
                            ' block handles the channel.
                            If DisplayState.DisplayForms(windowindex).IsSlotEnabled(c.CommIdListIndex) Then

                                ' Calibration-array types 104 and 105 pass without a size because
                                ' they are not read here; the calibration passes after the main
                                ' loop refresh them. Other types with a size of 0 or less are
                                ' marked failed.
                                If (c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) > 0) Or _
                                    c.tipo = CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA Or c.tipo = CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA Then

                                    ' Device data is always looked up on ServerNodes(0) by the
                                    ' channel's device name. If that device's static table start
                                    ' address is not valid, all its channels fail.
                                    If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).StaticTableStartAddress.IsOK() Then

                                        ' The snapshot entry for the device can mark it disabled
                                        ' for this cycle; the matching Else marks the channel
                                        ' failed and clears both working flags.
                                        If obj_mydeviceinfosbuilist(c.DbMisBasePuro_get).IsEnabled Then

                                            ' Calibration arrays are split off here, and every
                                            ' other type goes through the per-turn refresh check
                                            ' below.
                                            Select Case c.tipo

                                                ' No bytes are read for 104 and 105. The form is
                                                ' only told the read went well, and their
                                                ' RisultatoUltimaLettura is set by the last
                                                ' calibration pass.
                                                Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA

                                                    ' Counts as a successful read for the form even
                                                    ' though no bytes were fetched and RecordReadResult
                                                    ' is not called.
                                                    DisplayState.DisplayForms(windowindex).NotifyReadOk()
                                                ' All non-array types land here, including MEM,
                                                ' MEMDUMP, potentiometers and plain variables.
                                                Case Else

                                                    ' When the channel is not due this turn, nothing
                                                    ' happens to it, not even UpdateValueFromBits. It
                                                    ' keeps its last value and result.
                                                    If c.DaRefreshareInQuestoGiro Then

                                                        ' Types 11 and 13 with a Web address go to the Else
                                                        ' branch further down instead of the common path.
                                                        ' That branch reads them with the same calls and
                                                        ' conversions.
                                                        Dim don_t_read_because_it_is_alarm_status As Boolean
                                                        ' A Dim without an initializer inside a loop body
                                                        ' keeps its value across iterations in VB, so this
                                                        ' explicit False stops a Web-address control from
                                                        ' diverting the next control too.
                                                        don_t_read_because_it_is_alarm_status = False
                                                        ' Only MEM and MEMDUMP are checked, so every other
                                                        ' type with a Web address still takes the common
                                                        ' path.
                                                        Select Case c.tipo
                                                            Case CtrlTypeEnum.CTRL_TIPO_MEM, CtrlTypeEnum.CTRL_TIPO_MEMDUMP

                                                                ' The address type comes from VarSource, the same
                                                                ' object that supplies the address and size for the
                                                                ' read.
                                                                If c.VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.Web Then

                                                                    ' Setting this sends the control past the common
                                                                    ' path into the branch that handles MEM and MEMDUMP
                                                                    ' on their own.
                                                                    don_t_read_because_it_is_alarm_status = True

                                                                End If
                                                        End Select


                                                        ' Common path. Raw-hex controls are handled first,
                                                        ' then MEMDUMP as a string, then every other type
                                                        ' with a numeric conversion.
                                                        If don_t_read_because_it_is_alarm_status = False Then

                                                            ' Control type 1024 is shown as raw hex only.
                                                            ' lsbfirst is fixed to False, so the text follows
                                                            ' buffer order whatever the device's LSBMSB setting,
                                                            ' and no numeric value is updated.
                                                            If c.RepresentationAndControlType = 1024 Then

                                                                ' The address and size are both taken with
                                                                ' IsTooltipShown, so the bytes read match the size
                                                                ' that the conversion below is given.
                                                                myres = TryFillDeviceValues(obj_mydeviceinfosbuilist, liveData, Devicename, _
                                                                                       c.VarAddressAndSize.VarSource.FullAddressProperty _
                                                                                            (DisplayState.IsTooltipShown).ReadOnlyAddressValue(), _
                                                                                       c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), buf)

                                                                ' On success only the hex text changes;
                                                                ' Valore_ULONG_DaDevice and Valore_FLOAT_DaDevice
                                                                ' keep whatever they held before.
                                                                If myres Then
                                                                    Dim lsbfirst As Boolean
                                                                    ' Declared inside the If, yet reassigned to False on
                                                                    ' every pass, so no earlier value can carry over
                                                                    ' into the conversion.
                                                                    lsbfirst = False
                                                                    ' Converts CustomSize bytes of buf into hex text
                                                                    ' without a 0x prefix, in buffer order because
                                                                    ' lsbfirst is False.
                                                                    c.DatoHex_Originale = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                            c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), _
                                                                                                            lsbfirst, buf)

                                                                    ' No interpretation step applies to this type, so
                                                                    ' the interpreted text is the raw text.
                                                                    c.DatoHex_Interpretato = c.DatoHex_Originale

                                                                    ' Marked representable before the result is
                                                                    ' recorded, so anything that RecordReadResult reads
                                                                    ' already sees the new state.
                                                                    c.Rappresentabile = True
                                                                    RecordReadResult(c, True)

                                                                    ' Only the success branch tells the form; the
                                                                    ' failure branch below calls NotifyReadFailed
                                                                    ' instead.
                                                                    DisplayState.DisplayForms(windowindex).NotifyReadOk()

                                                                Else

                                                                    ' On failure the last hex text is kept, unlike the
                                                                    ' type 13 paths, which reset it to "0". The
                                                                    ' device-wide and global working flags are cleared
                                                                    ' and the form is told the read failed.
                                                                    RecordReadResult(c, False)
                                                                    MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).DevIDVar_AllMyChannelsAreWorking = False
                                                                    AllChannelsWorking = False

                                                                    DisplayState.DisplayForms(windowindex).NotifyReadFailed()
                                                                End If
                                                                ' The / operator divides as Double and the sum is
                                                                ' rounded back to Short, so a size of 16 adds 2 and
                                                                ' a size of 4 adds 0.5, which rounds to even. This
                                                                ' runs whether or not the read succeeded.
                                                                i_cyclecounter_read += c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) / 8

                                                            Else
                                                                ' MEMDUMP is sent to the string-only path at the end
                                                                ' of this If; every other type is read and converted
                                                                ' numerically.
                                                                If c.tipo <> CtrlTypeEnum.CTRL_TIPO_MEMDUMP Then

                                                                    ' Fills buf with CustomSize bytes from the channel's
                                                                    ' full address on its own device in the snapshot.
                                                                    myres = TryFillDeviceValues(obj_mydeviceinfosbuilist, liveData, Devicename, _
                                                                                             c.VarAddressAndSize.VarSource.FullAddressProperty _
                                                                                            (DisplayState.IsTooltipShown).ReadOnlyAddressValue(), _
                                                                                             c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), buf)


                                                                    ' Counted as one read however many bytes the channel
                                                                    ' has, and counted even when the read fails.
                                                                    i_cyclecounter_read += 1
                                                                    ' Each Case below computes valuechanged before it
                                                                    ' overwrites DatoHex_Originale, because the
                                                                    ' comparison needs the previous text.
                                                                    If myres Then

                                                                        ' Example: previous text 00FF and new bytes giving
                                                                        ' 0100 make this True; identical text makes it
                                                                        ' False.
                                                                        Dim valuechanged As Boolean
                                                                        ' The representation type picks the conversion. 1280
                                                                        ' keeps the device byte order and parses the hex as
                                                                        ' an unsigned value. 512 and 768 do the same with
                                                                        ' the fixed order False. 1024 keeps only the hex
                                                                        ' text. Any other type is decoded from the buffer
                                                                        ' according to DtbELFVarType.
                                                                        Select Case c.RepresentationAndControlType
                                                                            ' Uses the device's LSBMSB setting for both the
                                                                            ' comparison and the stored text, so the two
                                                                            ' conversions give the same result for the same
                                                                            ' bytes.
                                                                            Case 1280
                                                                                ' The conversion is called once here for the
                                                                                ' comparison and again below for the assignment,
                                                                                ' each time with the same size, order and buffer.
                                                                                valuechanged = (c.DatoHex_Originale <> LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                            c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).LSBMSB, buf))


                                                                                ' Overwrites the previous text only after the
                                                                                ' comparison above has used it.
                                                                                c.DatoHex_Originale = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                            c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).LSBMSB, buf)


                                                                                ' For this type the interpreted text is the raw hex
                                                                                ' text; any later bit-sequence step works on these
                                                                                ' fields.
                                                                                c.DatoHex_Interpretato = c.DatoHex_Originale
                                                                                ' A parse error is only debug-printed and leaves the
                                                                                ' value at 0. The read still counts as successful
                                                                                ' and the channel stays representable.
                                                                                Try
                                                                                    ' The "0x" prefix is added because DatoHex_Originale
                                                                                    ' is stored without one.
                                                                                    c.Valore_ULONG_DaDevice = LandaVik.StringModule.ValEsa("0x" & c.DatoHex_Originale)
                                                                                Catch ex As Exception
                                                                                    ' Only the exception message is printed for
                                                                                    ' debugging; the read is not turned into a failure.
                                                                                    GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                                                                                    ' The value is zeroed here, so a text that cannot be
                                                                                    ' parsed never leaves the previous number in place.
                                                                                    c.Valore_ULONG_DaDevice = 0
                                                                                End Try

                                                                                ' The float value is zeroed, so for this type only
                                                                                ' the integer value carries data.
                                                                                c.Valore_FLOAT_DaDevice = 0
                                                                                ' Set True whatever happened in the parse above.
                                                                                c.Rappresentabile = True
                                                                                ' Recorded as a success even when the parse failed
                                                                                ' and the value was zeroed.
                                                                                RecordReadResult(c, True)
                                                                            ' Both 512 and 768 take the same steps: the fixed
                                                                            ' False byte order, then an unsigned parse of the
                                                                            ' hex text.
                                                                            Case 512, 768


                                                                                ' With the fixed order False, the comparison and the
                                                                                ' stored text ignore the device's LSBMSB setting.
                                                                                valuechanged = (c.DatoHex_Originale <> LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                            c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), False, buf))


                                                                                ' Stored in buffer order, so the hex text of these
                                                                                ' types matches the byte order the device sent.
                                                                                c.DatoHex_Originale = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                            c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), False, buf)


                                                                                ' Interpreted text equals the raw text before
                                                                                ' UpdateValueFromBits runs at the end of this turn.
                                                                                c.DatoHex_Interpretato = c.DatoHex_Originale
                                                                                ' Parsed from the same text that was just stored, so
                                                                                ' the number and the text agree unless the parse
                                                                                ' throws.
                                                                                Try
                                                                                    c.Valore_ULONG_DaDevice = LandaVik.StringModule.ValEsa("0x" & c.DatoHex_Originale)
                                                                                Catch ex As Exception
                                                                                    GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                                                                                    ' On a parse failure the value is zeroed and the
                                                                                    ' read is still recorded as a success below.
                                                                                    c.Valore_ULONG_DaDevice = 0
                                                                                End Try

                                                                                ' These types carry no float value.
                                                                                c.Valore_FLOAT_DaDevice = 0
                                                                                ' Representability does not depend on the parse
                                                                                ' outcome for these types.
                                                                                c.Rappresentabile = True
                                                                                RecordReadResult(c, True)
                                                                            Case 1024
                                                                                valuechanged = (c.DatoHex_Originale <> LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                            c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), False, buf))

                                                                                c.DatoHex_Originale = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                            c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), False, buf)
                                                                                c.DatoHex_Interpretato = c.DatoHex_Originale
                                                                                ' Both numeric values are zeroed, so readers of this
                                                                                ' type must use the hex text.
                                                                                c.Valore_ULONG_DaDevice = 0
                                                                                c.Valore_FLOAT_DaDevice = 0
                                                                                c.Rappresentabile = True
                                                                                RecordReadResult(c, True)
                                                                            ' Any representation type not listed above is
                                                                            ' decoded from the buffer according to DtbELFVarType
                                                                            ' rather than parsed from hex text.
                                                                            Case Else

                                                                                ' DtbELFVarType 3 is decoded as a float. The integer
                                                                                ' value and the hex text use the fixed order False,
                                                                                ' while the float uses the device's LSBMSB setting.
                                                                                If c.DtbELFVarType = 3 Then


                                                                                    ' Declared inside the If branch and set to 0 before
                                                                                    ' the decode, so no value can carry over from an
                                                                                    ' earlier control.
                                                                                    Dim valoreFLOAT As Double

                                                                                    valoreFLOAT = 0

                                                                                    ' Myvariablethisvariablevarus is passed to both
                                                                                    ' buffer reads. Rappresentabile below follows it as
                                                                                    ' it stands after the float read, which is the later
                                                                                    ' of the two.
                                                                                    vardtb = MdiController.ServerNodes(0).ECTCommObj.GeneralReadDataFromBuffer(buf, c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), False, Myvariablethisvariablevarus)
                                                                                    ' The float is decoded with the device's LSBMSB
                                                                                    ' setting, while the integer decode above uses the
                                                                                    ' fixed order False.
                                                                                    valoreFLOAT = GallaNor.MathModule.GeneralReadFloatDataFromBuffer(buf, c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).LSBMSB, Myvariablethisvariablevarus)
                                                                                    ' Compared in buffer order, matching the text stored
                                                                                    ' below for this var type.
                                                                                    valuechanged = (c.DatoHex_Originale <> LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                            c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), False, buf))


                                                                                    ' The stored text uses the fixed order False, the
                                                                                    ' same order as the integer value decoded above.
                                                                                    c.DatoHex_Originale = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                            c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), False, buf)


                                                                                    ' The interpreted text starts equal to the raw text
                                                                                    ' each turn; UpdateValueFromBits may replace it at
                                                                                    ' the end of the turn.
                                                                                    c.DatoHex_Interpretato = c.DatoHex_Originale
                                                                                    ' The integer from the fixed-order decode is kept
                                                                                    ' alongside the float for this var type.
                                                                                    c.Valore_ULONG_DaDevice = vardtb

                                                                                    ' Only this var type stores a nonzero float; every
                                                                                    ' other conversion in this method zeroes it.
                                                                                    c.Valore_FLOAT_DaDevice = valoreFLOAT
                                                                                    c.Rappresentabile = Myvariablethisvariablevarus
                                                                                    ' Recorded as a successful read even when
                                                                                    ' Rappresentabile ends up False.
                                                                                    RecordReadResult(c, True)
                                                                                Else
                                                                                    ' For all other var types, the integer value and the
                                                                                    ' hex text both use the device's LSBMSB order, and
                                                                                    ' the float value is zeroed.
                                                                                    vardtb = MdiController.ServerNodes(0).ECTCommObj.GeneralReadDataFromBuffer(buf, c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).LSBMSB, Myvariablethisvariablevarus)


                                                                                    ' For these var types the comparison uses the
                                                                                    ' device's LSBMSB order, matching the integer decode
                                                                                    ' above.
                                                                                    valuechanged = (c.DatoHex_Originale <> LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                            c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).LSBMSB, buf))


                                                                                    ' Text and number now share the device byte order,
                                                                                    ' unlike the float var type, where the text stays in
                                                                                    ' buffer order.
                                                                                    c.DatoHex_Originale = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                            c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).LSBMSB, buf)


                                                                                    ' The raw and interpreted text start equal; only
                                                                                    ' UpdateValueFromBits, called after the read, can
                                                                                    ' make them differ.
                                                                                    c.DatoHex_Interpretato = c.DatoHex_Originale
                                                                                    ' The number comes from the buffer decode, not from
                                                                                    ' parsing the hex text as the 1280, 512 and 768
                                                                                    ' types do.
                                                                                    c.Valore_ULONG_DaDevice = vardtb

                                                                                    c.Valore_FLOAT_DaDevice = 0
                                                                                    ' Rappresentabile follows the flag from the integer
                                                                                    ' read, so a read can succeed and still leave the
                                                                                    ' channel not representable.
                                                                                    c.Rappresentabile = Myvariablethisvariablevarus
                                                                                    ' The read is recorded as a success even if the
                                                                                    ' decode left the channel not representable.
                                                                                    RecordReadResult(c, True)


                                                                                End If

                                                                        End Select

                                                                        ' Type 6 potentiometers also reload up to three
                                                                        ' breakpoint reference channels from the same device
                                                                        ' as the main value. This has to come after the main
                                                                        ' conversions, because each reference read
                                                                        ' overwrites buf.
                                                                        If c.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then
                                                                            ' The key is the control's own key in its
                                                                            ' collection; the same key form is used by the two
                                                                            ' later potentiometer lookups.
                                                                            Dim key3 As String
                                                                            key3 = c.MyKeyInCollection
                                                                            ' potenziometro is only used when Reading_value
                                                                            ' comes back True. Otherwise the reference channels
                                                                            ' are left as they were.
                                                                            potenziometro = DisplayState.DisplayForms(c.windowindex).GetPotentiometerControl(key3, Reading_value)
                                                                            ' When the lookup fails, the breakpoint references
                                                                            ' are neither read nor cleared in this step.
                                                                            If Reading_value Then

                                                                                ' One AddressS instance is created and passed to
                                                                                ' GetParametriPerLettura for all three breakpoints,
                                                                                ' together with readrize and StartAddr.
                                                                                readheader = New GallaNor.AddressS

                                                                                ' A breakpoint with no reference id is skipped and
                                                                                ' keeps its value. If its read parameters cannot be
                                                                                ' obtained or its read fails, AzzeraValore is called
                                                                                ' rather than keeping the old value.
                                                                                If potenziometro.BreakPoint1_ReferenceChannel.TemporaryReferenceChannelID <> "" Then

                                                                                    ' GetParametriPerLettura fills readheader and
                                                                                    ' readrize for this breakpoint; when it returns
                                                                                    ' False, no read is attempted and the value is
                                                                                    ' cleared.
                                                                                    If potenziometro.BreakPoint1_ReferenceChannel.GetParametriPerLettura(DisplayState.IsTooltipShown, readheader, readrize, StartAddr) Then
                                                                                        ' The read goes to Devicename, the device of the
                                                                                        ' potentiometer channel, with the byte count from
                                                                                        ' GetParametriPerLettura.
                                                                                        If TryFillDeviceValues(obj_mydeviceinfosbuilist, liveData, Devicename, readheader.ReadOnlyAddressValue(), readrize, buf) Then
                                                                                            ' Consumes buf at once, because the next breakpoint
                                                                                            ' read overwrites it.
                                                                                            potenziometro.BreakPoint1_ReferenceChannel.AssegnaValoreDaBuffer(buf)
                                                                                        Else
                                                                                            ' A failed reference read clears the value instead
                                                                                            ' of leaving stale data.
                                                                                            potenziometro.BreakPoint1_ReferenceChannel.AzzeraValore()
                                                                                        End If
                                                                                    Else
                                                                                        ' Missing read parameters also clear the value, the
                                                                                        ' same as a failed read.
                                                                                        potenziometro.BreakPoint1_ReferenceChannel.AzzeraValore()
                                                                                    End If
                                                                                End If

                                                                                ' Same steps as breakpoint 1, with the same
                                                                                ' readheader, readrize and StartAddr variables
                                                                                ' overwritten.
                                                                                If potenziometro.BreakPoint2_ReferenceChannel.TemporaryReferenceChannelID <> "" Then
                                                                                    ' readheader still holds the address from breakpoint
                                                                                    ' 1 until this call fills it again.
                                                                                    If potenziometro.BreakPoint2_ReferenceChannel.GetParametriPerLettura(DisplayState.IsTooltipShown, readheader, readrize, StartAddr) Then

                                                                                        ' Reads into the same buf as the main value, which
                                                                                        ' was already converted above.
                                                                                        If TryFillDeviceValues(obj_mydeviceinfosbuilist, liveData, Devicename, readheader.ReadOnlyAddressValue(), readrize, buf) Then
                                                                                            ' Consumed before the breakpoint 3 read refills buf.
                                                                                            potenziometro.BreakPoint2_ReferenceChannel.AssegnaValoreDaBuffer(buf)

                                                                                        Else

                                                                                            ' Cleared on a failed read, matching breakpoint 1.
                                                                                            potenziometro.BreakPoint2_ReferenceChannel.AzzeraValore()

                                                                                        End If
                                                                                    Else

                                                                                        ' Cleared when the read parameters cannot be
                                                                                        ' obtained.
                                                                                        potenziometro.BreakPoint2_ReferenceChannel.AzzeraValore()

                                                                                    End If
                                                                                End If

                                                                                ' Last of the three breakpoints; buf holds its bytes
                                                                                ' until the next control is read.
                                                                                If potenziometro.BreakPoint3_ReferenceChannel.TemporaryReferenceChannelID <> "" Then
                                                                                    ' Filled and used in the same way as for breakpoints
                                                                                    ' 1 and 2.
                                                                                    If potenziometro.BreakPoint3_ReferenceChannel.GetParametriPerLettura(DisplayState.IsTooltipShown, readheader, readrize, StartAddr) Then

                                                                                        ' The device is again Devicename, so all three
                                                                                        ' breakpoints are taken from the potentiometer's own
                                                                                        ' device.
                                                                                        If TryFillDeviceValues(obj_mydeviceinfosbuilist, liveData, Devicename, readheader.ReadOnlyAddressValue(), readrize, buf) Then
                                                                                            ' The last write to buf for this control;
                                                                                            ' UpdateValueFromBits below works from the control's
                                                                                            ' fields, not from buf.
                                                                                            potenziometro.BreakPoint3_ReferenceChannel.AssegnaValoreDaBuffer(buf)

                                                                                        Else

                                                                                            ' Cleared on a failed read, matching the other
                                                                                            ' breakpoints.
                                                                                            potenziometro.BreakPoint3_ReferenceChannel.AzzeraValore()

                                                                                        End If
                                                                                    Else

                                                                                        ' Cleared when the read parameters cannot be
                                                                                        ' obtained.
                                                                                        potenziometro.BreakPoint3_ReferenceChannel.AzzeraValore()

                                                                                    End If
                                                                                End If

                                                                            End If
                                                                        End If
                                                                        ' The form is told the read went well even if some
                                                                        ' reference reads failed; only the main value
                                                                        ' decides.
                                                                        DisplayState.DisplayForms(windowindex).NotifyReadOk()
                                                                    Else
                                                                        ' The previous hex text and values are left as they
                                                                        ' were; the reference channels of a failing
                                                                        ' potentiometer are cleared later in the result
                                                                        ' check.
                                                                        RecordReadResult(c, False)
                                                                        ' The flag is cleared on the device object of
                                                                        ' ServerNodes(0) named by the channel, so one
                                                                        ' failing channel marks the whole device.
                                                                        MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).DevIDVar_AllMyChannelsAreWorking = False
                                                                        ' Cleared globally as well, so a single failure
                                                                        ' anywhere in the main loop leaves
                                                                        ' AllChannelsWorking False for the rest of the
                                                                        ' cycle.
                                                                        AllChannelsWorking = False
                                                                        ' The form learns of the failure; the result-check
                                                                        ' block further down then handles potentiometer
                                                                        ' cleanup.
                                                                        DisplayState.DisplayForms(windowindex).NotifyReadFailed()

                                                                    End If
                                                                Else
                                                                    ' MEMDUMP reads use the same address and size calls
                                                                    ' as the other types; only the conversion differs.
                                                                    myres = TryFillDeviceValues(obj_mydeviceinfosbuilist, liveData, Devicename, _
                                                                                             c.VarAddressAndSize.VarSource.FullAddressProperty _
                                                                                            (DisplayState.IsTooltipShown).ReadOnlyAddressValue(), _
                                                                                             c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), buf)

                                                                    ' Counted as one read whether or not it succeeds.
                                                                    i_cyclecounter_read += 1
                                                                    ' On success only the hex text is set, with no
                                                                    ' numeric conversion and no change to
                                                                    ' Valore_ULONG_DaDevice.
                                                                    If myres Then
                                                                        ' RdOk is set to False just before it is passed as
                                                                        ' the byte-order argument, so the string is always
                                                                        ' in buffer order.
                                                                        RdOk = False
                                                                        ' CShort raises OverflowException for sizes above
                                                                        ' 32767.
                                                                        lunghezzastringa = CShort(c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown))

                                                                        Dim datohex_originale As String

                                                                        ' Converts lunghezzastringa bytes of buf in buffer
                                                                        ' order, because RdOk is False.
                                                                        datohex_originale = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X(lunghezzastringa, RdOk, buf)

                                                                        ' Here the result is recorded before
                                                                        ' DatoHex_Originale is assigned, the reverse of the
                                                                        ' numeric paths above.
                                                                        c.Rappresentabile = True
                                                                        RecordReadResult(c, True)
                                                                        ' Assigned from the local string built above.
                                                                        c.DatoHex_Originale = datohex_originale

                                                                        ' The interpreted text mirrors the raw text;
                                                                        ' UpdateValueFromBits may change it after this.
                                                                        c.DatoHex_Interpretato = c.DatoHex_Originale
                                                                        ' The form is told of success only after both text
                                                                        ' fields are set.
                                                                        DisplayState.DisplayForms(windowindex).NotifyReadOk()
                                                                    Else
                                                                        ' On failure both strings are reset to "0", so the
                                                                        ' previous string is not left on display as if
                                                                        ' current.
                                                                        c.DatoHex_Originale = "0"
                                                                        ' Reset together with the raw text so both fields
                                                                        ' show the same placeholder.
                                                                        c.DatoHex_Interpretato = "0"
                                                                        RecordReadResult(c, False)
                                                                        ' The device flag and the global flag are cleared
                                                                        ' together, as on every read failure in the main
                                                                        ' loop.
                                                                        MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).DevIDVar_AllMyChannelsAreWorking = False
                                                                        AllChannelsWorking = False
                                                                        ' Only read failures notify the form; the
                                                                        ' disabled-device and bad-address branches further
                                                                        ' down do not.
                                                                        DisplayState.DisplayForms(windowindex).NotifyReadFailed()
                                                                    End If
                                                                End If
                                                            End If
                                                        Else
                                                            ' Web-address MEM controls get the same conversions
                                                            ' as the common path, but they get no raw-hex early
                                                            ' branch and no potentiometer reference reads.
                                                            If c.tipo = CtrlTypeEnum.CTRL_TIPO_MEM Then

                                                                ' Same device, address and size as the common path;
                                                                ' only the routing above differs.
                                                                myres = TryFillDeviceValues(obj_mydeviceinfosbuilist, liveData, Devicename, _
                                                                                         c.VarAddressAndSize.VarSource.FullAddressProperty _
                                                                                        (DisplayState.IsTooltipShown).ReadOnlyAddressValue(), _
                                                                                         c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), buf)

                                                                ' Counted as one read here too.
                                                                i_cyclecounter_read += 1
                                                                ' The conversions below match the common path case
                                                                ' by case.
                                                                If myres Then

                                                                    ' Computed in every Case before DatoHex_Originale is
                                                                    ' overwritten.
                                                                    Dim valuechanged As Boolean
                                                                    ' In this branch a 1024 type reaches the Select, so
                                                                    ' its Case below runs; in the common path such
                                                                    ' controls are handled before any Select.
                                                                    Select Case c.RepresentationAndControlType
                                                                        ' Device LSBMSB order for both the comparison text
                                                                        ' and the stored text.
                                                                        Case 1280
                                                                            valuechanged = (c.DatoHex_Originale <> LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                        c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).LSBMSB, buf))

                                                                            c.DatoHex_Originale = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                        c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).LSBMSB, buf)

                                                                            c.DatoHex_Interpretato = c.DatoHex_Originale
                                                                            ' A parse exception is only debug-printed, and the
                                                                            ' value becomes 0.
                                                                            Try
                                                                                c.Valore_ULONG_DaDevice = LandaVik.StringModule.ValEsa("0x" & c.DatoHex_Originale)
                                                                            Catch ex As Exception
                                                                                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                                                                                c.Valore_ULONG_DaDevice = 0
                                                                            End Try

                                                                            ' Float zeroed, as in the common path for this type.
                                                                            c.Valore_FLOAT_DaDevice = 0
                                                                            c.Rappresentabile = True
                                                                            ' Recorded as a success whatever the parse result.
                                                                            RecordReadResult(c, True)
                                                                        ' Fixed order False, like the common path for these
                                                                        ' types.
                                                                        Case 512, 768
                                                                            valuechanged = (c.DatoHex_Originale <> LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                        c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), False, buf))

                                                                            c.DatoHex_Originale = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                        c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), False, buf)

                                                                            c.DatoHex_Interpretato = c.DatoHex_Originale
                                                                            Try
                                                                                ' Parsed from the text just stored.
                                                                                c.Valore_ULONG_DaDevice = LandaVik.StringModule.ValEsa("0x" & c.DatoHex_Originale)
                                                                            Catch ex As Exception
                                                                                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                                                                                c.Valore_ULONG_DaDevice = 0
                                                                            End Try

                                                                            c.Valore_FLOAT_DaDevice = 0
                                                                            c.Rappresentabile = True
                                                                            ' Recorded as a success.
                                                                            RecordReadResult(c, True)
                                                                        ' Here 1024 keeps only the hex text, but unlike the
                                                                        ' common path's early branch it also zeroes both
                                                                        ' numeric values.
                                                                        Case 1024
                                                                            valuechanged = (c.DatoHex_Originale <> LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                        c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), False, buf))

                                                                            c.DatoHex_Originale = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                        c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), False, buf)
                                                                            c.DatoHex_Interpretato = c.DatoHex_Originale
                                                                            ' The integer value is zeroed, so only the hex text
                                                                            ' carries data.
                                                                            c.Valore_ULONG_DaDevice = 0
                                                                            c.Valore_FLOAT_DaDevice = 0
                                                                            c.Rappresentabile = True
                                                                            ' The text fields, the zeroed values and
                                                                            ' representability are all set before the result is
                                                                            ' recorded.
                                                                            RecordReadResult(c, True)
                                                                        ' Decoded from the buffer by DtbELFVarType, as in
                                                                        ' the common path.
                                                                        Case Else

                                                                            ' Var type 3 is decoded as a float with the mixed
                                                                            ' byte orders used in the common path.
                                                                            If c.DtbELFVarType = 3 Then

                                                                                Dim valoreFLOAT As Double

                                                                                valoreFLOAT = 0

                                                                                ' The integer decode uses the fixed order False.
                                                                                vardtb = MdiController.ServerNodes(0).ECTCommObj.GeneralReadDataFromBuffer(buf, c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), False, Myvariablethisvariablevarus)
                                                                                ' The float decode uses the device's LSBMSB setting.
                                                                                valoreFLOAT = GallaNor.MathModule.GeneralReadFloatDataFromBuffer(buf, c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).LSBMSB, Myvariablethisvariablevarus)
                                                                                valuechanged = (c.DatoHex_Originale <> LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                        c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), False, buf))

                                                                                c.DatoHex_Originale = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                        c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), False, buf)

                                                                                c.DatoHex_Interpretato = c.DatoHex_Originale
                                                                                ' Keeps the integer from the fixed-order decode.
                                                                                c.Valore_ULONG_DaDevice = vardtb

                                                                                c.Valore_FLOAT_DaDevice = valoreFLOAT
                                                                                ' Follows the shared representability flag after
                                                                                ' both decodes.
                                                                                c.Rappresentabile = Myvariablethisvariablevarus
                                                                                RecordReadResult(c, True)
                                                                            Else
                                                                                ' The integer decode uses the device's LSBMSB order
                                                                                ' for the other var types.
                                                                                vardtb = MdiController.ServerNodes(0).ECTCommObj.GeneralReadDataFromBuffer(buf, c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).LSBMSB, Myvariablethisvariablevarus)

                                                                                valuechanged = (c.DatoHex_Originale <> LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                        c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).LSBMSB, buf))

                                                                                c.DatoHex_Originale = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X( _
                                                                                                        c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).LSBMSB, buf)

                                                                                c.DatoHex_Interpretato = c.DatoHex_Originale
                                                                                c.Valore_ULONG_DaDevice = vardtb

                                                                                c.Valore_FLOAT_DaDevice = 0
                                                                                ' Follows the decode flag, so a successful read can
                                                                                ' still be marked not representable.
                                                                                c.Rappresentabile = Myvariablethisvariablevarus
                                                                                RecordReadResult(c, True)

                                                                            End If

                                                                    End Select
                                                                    ' NotifyReadOk is called once after whichever Case
                                                                    ' ran.
                                                                    DisplayState.DisplayForms(windowindex).NotifyReadOk()
                                                                Else
                                                                    ' Only the result and the working flags change; the
                                                                    ' hex text is left as it was for MEM in this branch.
                                                                    RecordReadResult(c, False)
                                                                    MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).DevIDVar_AllMyChannelsAreWorking = False
                                                                    AllChannelsWorking = False
                                                                    ' The form is notified of the failure.
                                                                    DisplayState.DisplayForms(windowindex).NotifyReadFailed()
                                                                End If
                                                            ElseIf c.tipo = CtrlTypeEnum.CTRL_TIPO_MEMDUMP Then
                                                                ' Same address and size calls as the other paths.
                                                                myres = TryFillDeviceValues(obj_mydeviceinfosbuilist, liveData, Devicename, _
                                                                                         c.VarAddressAndSize.VarSource.FullAddressProperty _
                                                                                        (DisplayState.IsTooltipShown).ReadOnlyAddressValue(), _
                                                                                         c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), buf)

                                                                ' Counted as one read.
                                                                i_cyclecounter_read += 1
                                                                If myres Then
                                                                    ' Fixed to False, giving hex text in buffer order.
                                                                    RdOk = False
                                                                    ' The same CShort conversion as the common MEMDUMP
                                                                    ' path, so sizes above 32767 throw here too.
                                                                    lunghezzastringa = CShort(c.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown))

                                                                    Dim datohex_originale As String

                                                                    ' The conversion takes the Short length and the
                                                                    ' fixed order.
                                                                    datohex_originale = LandaVik.StringModule.FromOneBasedByteArrayToPureHexStringWithout0X(lunghezzastringa, RdOk, buf)

                                                                    c.DatoHex_Originale = datohex_originale

                                                                    c.DatoHex_Interpretato = c.DatoHex_Originale
                                                                    c.Rappresentabile = True
                                                                    ' In this branch the text is assigned before the
                                                                    ' result is recorded.
                                                                    RecordReadResult(c, True)
                                                                    DisplayState.DisplayForms(windowindex).NotifyReadOk()
                                                                Else
                                                                    ' The raw text is reset to "0" on failure, as in the
                                                                    ' common MEMDUMP path.
                                                                    c.DatoHex_Originale = "0"
                                                                    c.DatoHex_Interpretato = "0"
                                                                    RecordReadResult(c, False)
                                                                    ' The device's working flag is cleared.
                                                                    MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).DevIDVar_AllMyChannelsAreWorking = False
                                                                    AllChannelsWorking = False
                                                                    DisplayState.DisplayForms(windowindex).NotifyReadFailed()
                                                                End If
                                                            Else
                                                                RecordReadResult(c, False)
                                                                MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).DevIDVar_AllMyChannelsAreWorking = False
                                                                AllChannelsWorking = False
                                                            End If
                                                        End If
                                                        ' Runs after every attempt in this turn, whether the
                                                        ' read succeeded or failed.
                                                        UpdateValueFromBits(c)
                                                    Else

                                                    End If
                                            End Select

                                        Else
                                            ' No NotifyReadFailed here, so the form is told
                                            ' nothing when the device entry is disabled.
                                            RecordReadResult(c, False)

                                            ' A disabled device still counts as not working, for
                                            ' this device and globally.
                                            MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).DevIDVar_AllMyChannelsAreWorking = False
                                            AllChannelsWorking = False
                                        End If

                                    Else
                                        ' Reached when the static table start address of the
                                        ' channel's device fails IsOK; the form is not notified.
                                        RecordReadResult(c, False)

                                        ' Clears the same flags as a failed read.
                                        MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).DevIDVar_AllMyChannelsAreWorking = False
                                        AllChannelsWorking = False

                                    End If


                                Else
                                    ' The channel is always marked failed here. When
                                    ' CondizioneRispettoADatabase is 2, the device and global
                                    ' flags are left alone, so such channels do not make the
                                    ' device count as not working.
                                    RecordReadResult(c, False)
                                    ' CondizioneRispettoADatabase of 2 is the only value that
                                    ' spares the working flags; any other value clears them.
                                    If Not (c.CondizioneRispettoADatabase = 2) Then

                                        MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).DevIDVar_AllMyChannelsAreWorking = False

                                        AllChannelsWorking = False
                                    End If
                                End If
                            End If
                        End If


                        ' This check runs for every control that passed the form filter, including
                        ' those skipped above, so RisultatoUltimaLettura may still hold the result
                        ' of an earlier cycle.
                        If c.RisultatoUltimaLettura = False Then


                            ' Only potentiometers have follow-up work after a failed read.
                            If c.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then
                                Dim key As String

                                ' The same key as in the read path, so the lookup finds the same
                                ' potentiometer control.
                                key = c.MyKeyInCollection
                                ' This lookup runs even when no read was attempted this turn,
                                ' because the check uses whatever RisultatoUltimaLettura holds.
                                potenziometro = DisplayState.DisplayForms(c.windowindex).GetPotentiometerControl(key, Reading_value_lastfail)
                                ' When the lookup fails, neither the side table nor the references
                                ' are touched.
                                If Reading_value_lastfail Then

                                    ' And does not short-circuit, so
                                    ' ComePotenziometroHaTabellaLaterale is always called. The
                                    ' side table is unloaded only while
                                    ' TabellaCollegatacaricataCorrettamente is True. Clearing that
                                    ' flag below prevents a repeat on the next failed cycle and
                                    ' lets the success branch reload the table once reads recover.
                                    If c.ComePotenziometroHaTabellaLaterale() And potenziometro.TabellaCollegatacaricataCorrettamente Then
                                        ' The form's linked table is cleared before the
                                        ' potentiometer's own state is reset.
                                        DisplayState.DisplayForms(c.windowindex).ClearLinkedTable()
                                        ' Cleared so the success branch can reload the table once
                                        ' reads recover.
                                        potenziometro.TabellaCollegatacaricataCorrettamente = False
                                        ' Iniziotabella is reset to 0 along with the table flag.
                                        potenziometro.Iniziotabella = 0
                                        ' The side grid is hidden together with the layout column
                                        ' below.
                                        potenziometro.MySideGrid.Visible = False


                                        ' Column 1 of the main layout is collapsed to width 0
                                        ' along with hiding the side grid.
                                        potenziometro.SetMainLayoutColumnStyleWidth(1, 0)
                                        ' These locals are new each time the block runs and are
                                        ' not read after the call.
                                        Dim Some_attribute_has_to_be_changed As Boolean = False
                                        ' Initialised to 1100 before the call; the value is not
                                        ' used anywhere else in this method.
                                        Dim dwldlstd As Short = 1100
                                        Dim UseDefaultWindowIndex As Boolean = False
                                        Dim aspetto_da_gestire_alla_prossima_chiamata As Boolean = False

                                        ' Called after the side grid is hidden and the column
                                        ' collapsed, so the window is refreshed in its reduced
                                        ' layout.
                                        Call Access.PotentiometerCalibrationModule.RefreshCalibrationWindow(Some_attribute_has_to_be_changed, c, dwldlstd, UseDefaultWindowIndex, aspetto_da_gestire_alla_prossima_chiamata)

                                    End If
                                    ' After a failed read, the breakpoint reference values that
                                    ' have an id are cleared.
                                    If potenziometro.BreakPoint1_ReferenceChannel.TemporaryReferenceChannelID <> "" Then potenziometro.BreakPoint1_ReferenceChannel.AzzeraValore()
                                    ' Only breakpoints with a reference id are cleared, matching
                                    ' the read path, which reads only those.
                                    If potenziometro.BreakPoint2_ReferenceChannel.TemporaryReferenceChannelID <> "" Then potenziometro.BreakPoint2_ReferenceChannel.AzzeraValore()
                                    ' Breakpoint 3 follows the same rule.
                                    If potenziometro.BreakPoint3_ReferenceChannel.TemporaryReferenceChannelID <> "" Then potenziometro.BreakPoint3_ReferenceChannel.AzzeraValore()

                                End If
                            End If
                        Else
                            ' After a good read, only potentiometers need the linked-table reload
                            ' check.
                            If c.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then
                                Dim key As String
                                ' The same key as in the read path.
                                key = c.MyKeyInCollection

                                ' Out flag kept separate from the failure-branch lookup.
                                potenziometro = DisplayState.DisplayForms(c.windowindex).GetPotentiometerControl(key, Reading_value_lastok)
                                ' No reload is attempted when the lookup fails.
                                If Reading_value_lastok Then
                                    ' The linked table is reloaded when the channel has a
                                    ' calibration password, the table is not loaded yet and the
                                    ' reference channel condition is not 2. And does not
                                    ' short-circuit, so HasCalibrationPassword is called every
                                    ' time.
                                    If DeviceLink.DeviceLinkModule.HasCalibrationPassword(c) And (Not potenziometro.TabellaCollegatacaricataCorrettamente) And Not potenziometro.CondizioneReferenceChannel = 2 Then
                                        ' The form's linked table is cleared before the
                                        ' calibration window is refreshed.
                                        DisplayState.DisplayForms(c.windowindex).ClearLinkedTable()

                                        ' Fresh locals on each pass; what the call leaves in them
                                        ' is not read afterwards.
                                        Dim some_attribute_has_to_be_changed As Boolean = False
                                        Dim dwldlstd As Short = 1100
                                        Dim UseDefaultWindowIndex As Boolean = False
                                        Dim aspetto_da_gestire_alla_prossima_chiamata As Boolean = False

                                        ' The same call as in the failure branch, with the same
                                        ' starting arguments.
                                        Call Access.PotentiometerCalibrationModule.RefreshCalibrationWindow(some_attribute_has_to_be_changed, c, dwldlstd, UseDefaultWindowIndex, aspetto_da_gestire_alla_prossima_chiamata)
                                    End If
                                End If

                            End If

                        End If

                    End If
                Next
            Next


            ' Trigger and alarm channels are read only while a log, an alarm check or alarm
            ' configuration, or SpareFlag is active.
            Reading_logging = False
            ' Or does not short-circuit, so every log and alarm flag is read each cycle.
            If LogManager.GeneralLogActive Or LogManager.FixedAreaLogActive _
                Or (MdiController.AlarmManager.AlarmCheckIsRunning Or MdiController.AlarmManager.AlarmIsBeingConfigured) _
                Or LogManager.SpareFlag Then
                ' Set only here; it stays False when none of the conditions hold, and the whole
                ' trigger section is skipped.
                Reading_logging = True
            End If


            ' All trigger reads below use the same snapshot and buf as the main loop.
            If Reading_logging Then

                ' Either log object may be Nothing, and each of its two trigger modes is checked
                ' on its own.
                If LogManager.GeneralLog IsNot Nothing Then

                    ' Trigger channels are read only while this trigger mode is enabled on the
                    ' general log.
                    If (LogManager.GeneralLog.triggerModeLogging.Enabled) Then

                        ' Trigger channels are read from their own device, address and byte count,
                        ' and a failed read calls AzzeraValore. These reads change neither
                        ' AllChannelsWorking nor any device flag.
                        For Each canale As TalvaLor.OnTheFlyChannel In LogManager.GeneralLog.triggerModeLogging.channelList

                            ' Each trigger channel names its own device and byte count,
                            ' independent of any display control.
                            If TryFillDeviceValues(obj_mydeviceinfosbuilist, liveData, canale.GetDeviceName(), _
                                    canale.GetFullAddress().ReadOnlyAddressValue(), canale.GetNBytes(), buf) Then
                                ' Consumes buf before the next channel's read overwrites it.
                                canale.AssegnaValoreDaBuffer(buf)
                            Else
                                ' A failed trigger read clears the channel value.
                                canale.AzzeraValore()
                            End If
                        Next
                    End If

                    ' The alternative-interval channel list is read separately from the logging
                    ' trigger list.
                    If LogManager.GeneralLog.triggerModeAlternativeInterval.Enabled Then
                        For Each canale As TalvaLor.OnTheFlyChannel In LogManager.GeneralLog.triggerModeAlternativeInterval.channelList
                            ' Same read pattern as the logging trigger channels.
                            If TryFillDeviceValues(obj_mydeviceinfosbuilist, liveData, canale.GetDeviceName(), _
                                    canale.GetFullAddress().ReadOnlyAddressValue(), canale.GetNBytes(), buf) Then
                                ' Assigned from the freshly filled buf.
                                canale.AssegnaValoreDaBuffer(buf)
                            Else
                                ' Cleared on failure.
                                canale.AzzeraValore()
                            End If
                        Next
                    End If
                End If


                ' The fixed-area log is handled like the general log, with its own two channel
                ' lists.
                If LogManager.FixedAreaLog IsNot Nothing Then

                    ' Logging trigger mode of the fixed-area log.
                    If LogManager.FixedAreaLog.triggerModeLogging.Enabled Then

                        For Each canale As TalvaLor.OnTheFlyChannel In LogManager.FixedAreaLog.triggerModeLogging.channelList

                            ' Reads from each channel's own device.
                            If TryFillDeviceValues(obj_mydeviceinfosbuilist, liveData, canale.GetDeviceName(), _
                                    canale.GetFullAddress().ReadOnlyAddressValue(), canale.GetNBytes(), buf) Then
                                ' Assigned from buf.
                                canale.AssegnaValoreDaBuffer(buf)
                            Else
                                ' Cleared on failure.
                                canale.AzzeraValore()
                            End If
                        Next
                    End If

                    ' Alternative-interval trigger mode of the fixed-area log.
                    If LogManager.FixedAreaLog.triggerModeAlternativeInterval.Enabled Then
                        For Each canale As TalvaLor.OnTheFlyChannel In LogManager.FixedAreaLog.triggerModeAlternativeInterval.channelList
                            ' Same read pattern.
                            If TryFillDeviceValues(obj_mydeviceinfosbuilist, liveData, canale.GetDeviceName(), _
                                    canale.GetFullAddress().ReadOnlyAddressValue(), canale.GetNBytes(), buf) Then
                                ' Assigned from buf.
                                canale.AssegnaValoreDaBuffer(buf)
                            Else
                                ' Cleared on failure.
                                canale.AzzeraValore()
                            End If
                        Next
                    End If
                End If


                ' Alarm trigger channels are read only while the alarm manager is WaitingForData,
                ' on top of the alarm condition already in Reading_logging.
                If (MdiController.AlarmManager.AlarmCheckIsRunning Or MdiController.AlarmManager.AlarmIsBeingConfigured) And MdiController.AlarmManager.WaitingForData Then
                    ' Alarm trigger channels come from the alarm manager's own list, not from any
                    ' log.
                    For Each canale As TalvaLor.OnTheFlyChannel In MdiController.AlarmManager.alarmTrigger.channelList

                        ' Each alarm trigger channel supplies its own device name, address and
                        ' byte count.
                        If TryFillDeviceValues(obj_mydeviceinfosbuilist, liveData, canale.GetDeviceName(), _
                              canale.GetFullAddress().ReadOnlyAddressValue(), canale.GetNBytes(), buf) Then
                            ' Assigned from buf.
                            canale.AssegnaValoreDaBuffer(buf)
                        Else
                            ' A failed alarm trigger read clears the value.
                            canale.AzzeraValore()
                        End If
                    Next
                End If
            End If


            ' First calibration pass. For each loaded form in calibration submode, it reloads the
            ' form-level reference channels VAR, BP1 and BP2 from the form's base device, not from
            ' a channel's device. Only an empty caption, the active tab or the hidden tab qualify
            ' a form here; alarms, logging and ForceRefresh do not. FormStates and DisplayForms
            ' are indexed in parallel.
            For windowindex = 0 To UBound(DisplayState.FormStates)
                ' Forms not Loaded are skipped in both calibration passes.
                If DisplayState.FormStates(windowindex).Loaded Then
                    ' The filter here leaves out the alarm, logging and ForceRefresh conditions of
                    ' the main loop.
                    If DisplayState.DisplayForms(windowindex).Subtitle = "" _
                         Or DisplayState.DisplayForms(windowindex).Subtitle = CalibrationOptions.ActiveTabTracker.GetActiveTabName() _
                         Or DisplayState.DisplayForms(windowindex).Subtitle = ZenmeRix.MainModule.GetHiddenTabName() Then

                        ' One AddressS per form is shared by the VAR, BP1 and BP2 reads.
                        Dim readheader_collegata1 As New GallaNor.AddressS
                        ' Only forms in calibration submode have their form-level references read.
                        If DisplayState.FormStates(windowindex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then

                            ' The form-level references are reread once for every 104 or 105
                            ' control that has animation_is_available. A form with two such arrays
                            ' therefore reads them twice per cycle.
                            For Each c In DisplayState.ControlCache(windowindex).Values
                                ' Only calibration curve and map controls trigger the reference
                                ' reads; other types pass through.
                                Select Case c.tipo
                                    Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA
                                        ' Declared inside the loop; it is assigned fresh by
                                        ' GetCalibrationArrayControl for each array control.
                                        Dim CalibrazioneArray As MelriZa.Controllo_tipo_CalibrationArray
                                        Dim calibration_read_ok As Boolean
                                        ' The lookup uses the control's own window and key.
                                        CalibrazioneArray = DisplayState.DisplayForms(c.windowindex).GetCalibrationArrayControl(c.MyKeyInCollection, calibration_read_ok)
                                        ' Without animation, the form's reference channels are not
                                        ' read and keep their last values.
                                        If CalibrazioneArray.animation_is_available Then

                                            ' Each form-level reference may be Nothing and is
                                            ' skipped when it is.
                                            If DisplayState.FormStates(windowindex).ReferenceChannel_VAR IsNot Nothing Then
                                                ' A reference with an empty id is skipped and keeps
                                                ' its value.
                                                If DisplayState.FormStates(windowindex).ReferenceChannel_VAR.TemporaryReferenceChannelID <> "" Then
                                                    ' Fills readheader_collegata1 and
                                                    ' readrize_collegata1 for the VAR reference.
                                                    If DisplayState.FormStates(windowindex).ReferenceChannel_VAR.GetParametriPerLettura(DisplayState.IsTooltipShown, readheader_collegata1, readrize_collegata1, TemporaryStartTime) Then


                                                        ' Read from the form's base device named in
                                                        ' FormStates, not from the control's device.
                                                        If TryFillDeviceValues(obj_mydeviceinfosbuilist, liveData, DisplayState.FormStates(windowindex).Base.Devicename _
                                                         , readheader_collegata1.ReadOnlyAddressValue(), readrize_collegata1, buf) Then
                                                            ' Consumed before the BP1 read overwrites buf.
                                                            DisplayState.FormStates(windowindex).ReferenceChannel_VAR.AssegnaValoreDaBuffer(buf)
                                                        Else
                                                            ' Cleared on a failed read.
                                                            DisplayState.FormStates(windowindex).ReferenceChannel_VAR.AzzeraValore()
                                                        End If
                                                    Else
                                                        ' Cleared when the read parameters cannot be
                                                        ' obtained.
                                                        DisplayState.FormStates(windowindex).ReferenceChannel_VAR.AzzeraValore()
                                                    End If
                                                End If
                                            End If

                                            ' BP1 follows the same Nothing, id and parameter
                                            ' checks as VAR.
                                            If DisplayState.FormStates(windowindex).ReferenceChannel_BP1 IsNot Nothing Then
                                                If DisplayState.FormStates(windowindex).ReferenceChannel_BP1.TemporaryReferenceChannelID <> "" Then
                                                    ' Overwrites the address and size left by the VAR
                                                    ' read.
                                                    If DisplayState.FormStates(windowindex).ReferenceChannel_BP1.GetParametriPerLettura(DisplayState.IsTooltipShown, readheader_collegata1, readrize_collegata1, TemporaryStartTime) Then

                                                        ' Also read from the form's base device.
                                                        If TryFillDeviceValues(obj_mydeviceinfosbuilist, liveData, DisplayState.FormStates(windowindex).Base.Devicename _
                                                         , readheader_collegata1.ReadOnlyAddressValue(), readrize_collegata1, buf) Then
                                                            ' Assigned from buf before BP2 is read.
                                                            DisplayState.FormStates(windowindex).ReferenceChannel_BP1.AssegnaValoreDaBuffer(buf)
                                                        Else
                                                            ' Cleared on failure.
                                                            DisplayState.FormStates(windowindex).ReferenceChannel_BP1.AzzeraValore()
                                                        End If
                                                    Else
                                                        ' Cleared when parameters are missing.
                                                        DisplayState.FormStates(windowindex).ReferenceChannel_BP1.AzzeraValore()
                                                    End If
                                                End If
                                            End If

                                            ' BP2 is the last form-level reference, handled like
                                            ' VAR and BP1.
                                            If DisplayState.FormStates(windowindex).ReferenceChannel_BP2 IsNot Nothing Then
                                                If DisplayState.FormStates(windowindex).ReferenceChannel_BP2.TemporaryReferenceChannelID <> "" Then

                                                    ' Overwrites the address and size left by BP1.
                                                    If DisplayState.FormStates(windowindex).ReferenceChannel_BP2.GetParametriPerLettura(DisplayState.IsTooltipShown, readheader_collegata1, readrize_collegata1, TemporaryStartTime) Then

                                                        ' Also read from the form's base device.
                                                        If TryFillDeviceValues(obj_mydeviceinfosbuilist, liveData, DisplayState.FormStates(windowindex).Base.Devicename _
                                                         , readheader_collegata1.ReadOnlyAddressValue(), readrize_collegata1, buf) Then
                                                            ' Assigned from buf.
                                                            DisplayState.FormStates(windowindex).ReferenceChannel_BP2.AssegnaValoreDaBuffer(buf)
                                                        Else
                                                            ' Cleared on failure.
                                                            DisplayState.FormStates(windowindex).ReferenceChannel_BP2.AzzeraValore()
                                                        End If
                                                    Else
                                                        ' Cleared when parameters are missing.
                                                        DisplayState.FormStates(windowindex).ReferenceChannel_BP2.AzzeraValore()
                                                    End If
                                                End If
                                            End If

                                        End If
                                End Select

                            Next

                        End If
                    End If
                End If
            Next


            ' Second calibration pass, which refreshes the arrays themselves. Its form filter also
            ' accepts active alarms and logging with LogEnable. Here logging does not separate
            ' fixed-area forms, and ForceRefresh is not part of the filter.
            For windowindex = 0 To UBound(DisplayState.FormStates)
                ' The Loaded check comes first, so the caption lookups run only for loaded forms.
                If DisplayState.FormStates(windowindex).Loaded Then
                    ' And binds tighter than Or, so each logging term reads as (log active And
                    ' LogEnable); every term is evaluated because Or does not short-circuit.
                    If DisplayState.DisplayForms(windowindex).Subtitle = "" _
                                Or DisplayState.DisplayForms(windowindex).Subtitle = CalibrationOptions.ActiveTabTracker.GetActiveTabName() _
                                Or DisplayState.DisplayForms(windowindex).Subtitle = ZenmeRix.MainModule.GetHiddenTabName() _
                                Or (MdiController.AlarmManager.AlarmCheckIsRunning Or MdiController.AlarmManager.AlarmIsBeingConfigured) _
                                Or LogManager.GeneralLogActive And DisplayState.FormStates(windowindex).LogEnable _
                                Or LogManager.FixedAreaLogActive And DisplayState.FormStates(windowindex).LogEnable Then

                        ' As in the first pass, only forms in calibration submode have their
                        ' arrays refreshed.
                        If DisplayState.FormStates(windowindex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then

                            ' Walks the controls of this window's cache; non-array types fall
                            ' through the Select untouched.
                            For Each c In DisplayState.ControlCache(windowindex).Values
                                Select Case c.tipo

                                    Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_CURVA, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE_MAPPA

                                        Dim CalibrazioneArray As MelriZa.Controllo_tipo_CalibrationArray
                                        Dim calibration_read_ok As Boolean

                                        ' The array object is taken by the control's key from its
                                        ' own form.
                                        CalibrazioneArray = DisplayState.DisplayForms(c.windowindex).GetCalibrationArrayControl(c.MyKeyInCollection, calibration_read_ok)

                                        ' Calibration formulas are loaded whenever FormuleCaricate
                                        ' is False, and the outcome is stored in
                                        ' CompletamentoDatiCalibrazioneFlag.
                                        If DisplayState.FormStates(c.windowindex).FormuleCaricate = False Then

                                            Dim formule_list As New List(Of String)
                                            Dim FillCompleterefCourseprovenance_Izero As Boolean = False
                                            ' The formulas are loaded from the form's
                                            ' ListaVariabiliFormule and the descriptor named in
                                            ' its Base, and the returned flag is stored on
                                            ' FormStates(windowindex).
                                            DisplayState.FormStates(windowindex).CompletamentoDatiCalibrazioneFlag = DisplayState.DisplayForms(c.windowindex).LoadCalibrationFormulas(DisplayState.FormStates(c.windowindex).ListaVariabiliFormule, DisplayState.FormStates(c.windowindex).Base.CalibrationDescriptorName)
                                            If DisplayState.FormStates(windowindex).CompletamentoDatiCalibrazioneFlag Then

                                            End If

                                        End If

                                        ' Arrays in the Not_Available,
                                        ' Has_all_data_is_OK_sent_by_remote and
                                        ' Updating_the_DSP_values states are refreshed from the
                                        ' device, with the window title from GetWindowTitle.
                                        Select Case CalibrazioneArray.Stability
                                            Case LandaVik.LorneNex.ArrayStabilitylevels.Not_Available, LandaVik.LorneNex.ArrayStabilitylevels.Has_all_data_is_OK_sent_by_remote
                                                Dim change_detected As Boolean = False


                                                Dim NewStringValue As String
                                                ' The title is rebuilt from the control on every
                                                ' refresh and passed to Refreshdacentralina.
                                                NewStringValue = ControlConfiguration.CalibrationWindowLoader.GetWindowTitle(c)
                                                ' Refreshdacentralina may change Stability, which is
                                                ' checked right after the call.
                                                Call CalibrazioneArray.Refreshdacentralina(NewStringValue, change_detected)
                                                ' When the refresh does not reach
                                                ' IsOK_and_Not_Updating_the_DSP_values,
                                                ' RisultatoUltimaLettura and LatestReadTime keep
                                                ' their earlier values.
                                                If CalibrazioneArray.Stability = LandaVik.LorneNex.ArrayStabilitylevels.IsOK_and_Not_Updating_the_DSP_values Then
                                                    ' The array counts as read only when the refresh
                                                    ' leaves it in IsOK_and_Not_Updating_the_DSP_values.
                                                    ' On success, 104 and 105 controls get their result
                                                    ' here, because the main loop calls no
                                                    ' RecordReadResult for them when their checks pass.
                                                    c.RisultatoUltimaLettura = True
                                                    ' Environment.TickCount is milliseconds since system
                                                    ' start held in an Int32, and it wraps to negative
                                                    ' after about 24.9 days. Elapsed time from
                                                    ' LatestReadTime must be taken by subtraction, not
                                                    ' by comparing the raw values.
                                                    c.LatestReadTime = Environment.TickCount
                                                End If


                                            ' Arrays that are updating their DSP values take the
                                            ' same refresh steps as the states above.
                                            Case LandaVik.LorneNex.ArrayStabilitylevels.Updating_the_DSP_values
                                                Dim change_detected As Boolean = False
                                                Dim NewStringValue As String
                                                ' The title is rebuilt the same way as in the first
                                                ' Case.
                                                NewStringValue = ControlConfiguration.CalibrationWindowLoader.GetWindowTitle(c)
                                                ' Stability is checked after the refresh, as in the
                                                ' first Case.
                                                Call CalibrazioneArray.Refreshdacentralina(NewStringValue, change_detected)
                                                If CalibrazioneArray.Stability = LandaVik.LorneNex.ArrayStabilitylevels.IsOK_and_Not_Updating_the_DSP_values Then
                                                    ' Set True only when the refresh reached the OK
                                                    ' state.
                                                    c.RisultatoUltimaLettura = True
                                                    ' The timestamp is taken in the same TickCount units
                                                    ' as in the first Case.
                                                    c.LatestReadTime = Environment.TickCount
                                                End If

                                            ' IsOK_and_Not_Updating_the_DSP_values and every other
                                            ' unlisted state land here, so an array already in the
                                            ' OK state is not refreshed again and its control's
                                            ' result is left alone.
                                            Case Else
                                                'qui vuole tenere visualizzato l'ultimo dato perchè appunto non diventi simboli rossi


                                        End Select


                                    ' Plain calibration controls are matched here with no action,
                                    ' so they get nothing in this pass.
                                    Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE

                                End Select
                            Next

                        End If
                    End If
                End If
            Next

        End Sub
    End Module
End Namespace
