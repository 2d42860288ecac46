' Builds, for one device, the list of calibrations that can be edited online, for the BlockData,
' SbyteAreaMap and AscInAreaMap categories. Each public Load function clears the caller's list and
' refreshes the editable count. It then checks the editor limit, the online state and the table
' type. After that it fills a temporary DataSet through the device macro read, verifies its
' version and hands it to a category collector. Collectors find the static table start, gather the
' category's MemoryMap rows, fill the shared per-device description array and append
' CalibrationInfo entries. The device's ColumnFlags entry carries the outcome: collectors set it
' True when a name is found, and the Load function clears it on abort and then returns it.
Imports App.Data
Imports App.Messages
Imports App.State
Imports AppOptions
Imports CalibrationEditorCore
Imports CalibrationTreeView
Imports DeviceChecks
Imports DeviceSettings
Imports ECTBaseClassLibrary.Calibration
Imports ECTBaseClassLibrary.CalibrationModule
Imports ECTDbClassLibrary
Imports GallaNor
Imports GallaNor.EvneZa
Imports LandaVik.LorneNex
Imports LandaVik.ECTDeviceFunctions

Namespace CalibrationGrid2
    Partial Module CalibrationGridModule

        ''' <summary>
        ''' Returns the device's ColumnFlags entry after collecting BlockData calibrations into
        ''' calibrationList, or False when online editing is not possible for this device.
        ''' </summary>
        Public Function LoadCategoryOneCalibrations(ByVal deviceIndex As Integer, ByVal showMessages As Boolean, ByRef calibrationList As System.Collections.Generic.List(Of CalibrationInfo)) As Boolean

            Dim result As Boolean = True

            ' The list is cleared before any check, so every early False leaves the caller holding
            ' an empty list.
            calibrationList.Clear()

            Dim abortRequested As Boolean = False

            Dim editableRows As DataRow() = New DataRow() {}
            ' The editable count for BlockData is refreshed before the editor limit below is read
            ' from the same per-device calibration state.
            UpdateEditableCalibrationCount(deviceIndex, SoftwareCategory.BlockData, editableRows)

            Dim maxEditorCount As Integer = ApplicationState.Calibrations(deviceIndex).GetMaxOnLineEditorEnabledCalibrationCount

            ' VB's Or does not short-circuit, so all three operands are evaluated. If any is true,
            ' the result is False, and neither the editor nor ColumnFlags is touched.
            If maxEditorCount = 0 Or Not CalibrationSession.IsOnline Or ApplicationState.Calibrations(deviceIndex).BasicCalibrationInfo.TabelType = 0 Then

                result = False

            Else

                ' The editor stays disabled while the device is read and names are collected, and
                ' it is re-enabled just before returning.
                ApplicationState.CalibrationEditors(deviceIndex).Enabled = False

                Dim selectedDeviceName As String = ApplicationState.Calibrations(deviceIndex).Device_selezionato_fullPathDeviceName

                Dim deviceDataSet As DataSet = New DataSet
                Dim macroFlagA As Boolean = False
                Dim macroFlagB As Boolean = False
                Dim macroMessage As String = ""

                Dim variantFlag As Boolean = False

                Dim macroResult As Boolean = False

                Dim macroFlagC As Boolean = False

                ' Collection runs only when the device macro read fills deviceDataSet and its
                ' database version check passes; otherwise the list stays empty and the call fails.
                If ApplicationState.Calibrations(deviceIndex).CalibJalvaNoObj.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, deviceDataSet, CleanMultiDeviceSuffix(ApplicationState.Calibrations(deviceIndex).Device_selezionato_fullPathDeviceName), macroResult, macroFlagA, macroFlagB, macroMessage, Not StartupModule.DeviceAlterFlag, variantFlag, macroFlagC, False, True) Then
                    ' The version check gates the collector: if it fails, nothing is collected and
                    ' the call is treated as an abort.
                    If CalibrationManager.CheckDatabaseVersion(deviceDataSet, False) Then

                        CollectCategoryOneCalibrations(deviceIndex, deviceDataSet, variantFlag, showMessages, calibrationList, abortRequested)

                    Else
                        abortRequested = True
                    End If

                Else
                    abortRequested = True
                End If

                ' The DataSet lives only for this call; the entries added to the list hold just a
                ' name string and an index.
                deviceDataSet.Dispose()

                If abortRequested Then

                    ColumnFlags(deviceIndex) = False ' Finita analisi di questo processore prevedo nessuna calibrazione on line. Segnalo cmq questa condizione in quanto dA questa funzione si esce solo se l'utente non ha intenzione di procedere con le successive operazioni. 

                End If

                ' ColumnFlags is set True only by the collector and False only on abort, so
                ' without an abort the result keeps whatever value the entry already held before
                ' this call.
                result = ColumnFlags(deviceIndex)

                ApplicationState.CalibrationEditors(deviceIndex).Enabled = True

            End If

            Return result

        End Function

        ''' <summary>
        ''' Fills calibrationList with BlockData calibrations. It sets abortRequested only when an
        ''' address cannot be resolved or a name read fails; every other early exit leaves it False.
        ''' </summary>
        Private Sub CollectCategoryOneCalibrations(ByVal deviceIndex As Integer, ByRef deviceDataSet As DataSet, ByVal variantFlag As Boolean, ByVal showMessages As Boolean, ByVal calibrationList As System.Collections.Generic.List(Of CalibrationInfo), ByRef abortRequested As Boolean)

            Dim _DbCalibVnt_Editor_VariazioneRiferimento As String = ""

            ' The variant reference string starts empty and is passed to LoadDeviceSettings first.
            ' Every later address read and name read in this method and in TryReadCalibrationName
            ' then receives it.
            DeviceSettingsLoader.LoadDeviceSettings(deviceIndex, deviceDataSet, variantFlag, _DbCalibVnt_Editor_VariazioneRiferimento, ApplicationState.Calibrations(deviceIndex).Device_selezionato_fullPathDeviceName)

            Dim exitRequested As Boolean = False

            ' Only online sessions with TabelType 1 continue. Any other TabelType value exits
            ' without a message and without setting abortRequested.
            If CalibrationSession.IsOnline And ApplicationState.Calibrations(deviceIndex).BasicCalibrationInfo.TabelType = 1 Then

                Dim AddrS_ As AddressS = ApplicationState.Calibrations(deviceIndex).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(CalibrationSession.IsOnline, _DbCalibVnt_Editor_VariazioneRiferimento, False, True)

                ' The device name is recorded as the one used for the last static table search
                ' whether or not the lookup succeeded.
                ApplicationState.Calibrations(deviceIndex).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = ApplicationState.Calibrations(deviceIndex).Device_selezionato_fullPathDeviceName

                If Not AddrS_.IsOK Then

                    If showMessages Then

                        ' The communication problem message is shown only when the caller asked
                        ' for messages. The exit follows in both cases.
                        ApplicationState.Calibrations(deviceIndex).ECTCommObj.MessaggioProblemaComunicazione(_DbCalibVnt_Editor_VariazioneRiferimento, StartupModule.ResourceDataSet, ApplicationState.LanguageIndex, "", False)

                    End If

                    exitRequested = True

                End If

            Else

                exitRequested = True

            End If

            If exitRequested Then

                ' Leaving here does not set abortRequested, so the Load function returns the
                ' existing ColumnFlags value and an empty list.
                Exit Sub

            End If

            ' MapField is passed unchanged to TryReadCalibrationName for the per-row block data
            ' flag check. ContenutoMapDcp feeds only the Euro condition check below.
            Dim MapField As String = ApplicationState.Calibrations(deviceIndex).ECTCommObj.GetMapSwitchFieldContent(deviceDataSet)

            Dim ContenutoMapDcp As String = ApplicationState.Calibrations(deviceIndex).ECTCommObj.ContenutoCampoMapDcpFromOpenedDatabase(deviceDataSet)

            Dim MemoryMapTable As DataTable = deviceDataSet.Tables("MemoryMap")

            Dim AmmCmrStartTableRows() As DataRow = New DataRow() {}

            Dim CalibrationTypeCountFromDb As CalibrationTypeCount = New CalibrationTypeCount

            ' This fills AmmCmrStartTableRows with the MemoryMap rows for BlockData and counts
            ' them by type. Both loops below walk this array.
            ApplicationState.Calibrations(deviceIndex).CalibJalvaNoObj.RicavaInsiemi_download_upload_editable_exportable(deviceDataSet.Tables("MemoryMap"), SoftwareCategory.BlockData, "", AmmCmrStartTableRows, CalibrationTypeCountFromDb)

            ' With no editable calibration there is nothing to describe or name, so the method
            ' returns with an empty list and no abort.
            If CalibrationTypeCountFromDb.EditableCalibrationCount = 0 Then

                Exit Sub

            End If

            Dim CategoryAndExtCalibration1BasedCounter As Integer = 0

            ' The first pass assigns 1-based slots only to rows whose EditableCalibration is True,
            ' so slot numbers count editable rows and not positions in the array.
            For rowIndex As Integer = 1 To AmmCmrStartTableRows.Length

                If Not Convert.ToBoolean(AmmCmrStartTableRows(rowIndex - 1)("EditableCalibration")) Then Continue For

                CategoryAndExtCalibration1BasedCounter += 1

                ' The array is grown whenever its length does not exceed the counter. For example,
                ' length 1 with counter 1 is redimensioned to upper bound 2, which gives length 3,
                ' so slot 1 is valid and slot 0 stays unused.
                If Not (ApplicationState.Calibrations(deviceIndex).CategoryAndExtCalibration1BasedArray.Length > CategoryAndExtCalibration1BasedCounter) Then

                    ReDim Preserve ApplicationState.Calibrations(deviceIndex).CategoryAndExtCalibration1BasedArray(CategoryAndExtCalibration1BasedCounter + 1)

                End If

                ' Str$ puts a leading space before a non-negative number, and Trim$ removes it.
                ' LanguageIndex 2 therefore looks up column "DescL2". A missing column gives an
                ' empty description rather than an error.
                If deviceDataSet.Tables("MemoryMap").Columns.Contains("DescL" & Trim$(Str$(ApplicationState.LanguageIndex))) Then

                    ApplicationState.Calibrations(deviceIndex).CategoryAndExtCalibration1BasedArray(CategoryAndExtCalibration1BasedCounter) = CStr(AmmCmrStartTableRows(rowIndex - 1)("DescL" & Trim$(Str$(ApplicationState.LanguageIndex))))

                Else

                    ApplicationState.Calibrations(deviceIndex).CategoryAndExtCalibration1BasedArray(CategoryAndExtCalibration1BasedCounter) = ""

                End If

            Next

            ' The start address is resolved from the first row of the array, whatever its editable
            ' flag, and it is the base for the offset computed below.
            Dim StartTableAddress As AddressS = ApplicationState.Calibrations(deviceIndex).ECTCommObj.Get_XA_AMMStartAddress(CalibrationSession.IsOnline, _DbCalibVnt_Editor_VariazioneRiferimento, AmmCmrStartTableRows(0), "XA_AMMStartAddress")

            If Not StartTableAddress.IsOK Then

                Dim messageParameters() As String = {"1"}

                ' Message 94 with parameter "1" reports the failure for the first table. Setting
                ' abortRequested then makes the Load function clear ColumnFlags.
                Dim messageResult As MsgBoxResult = GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 94, messageParameters)

                abortRequested = True

                Exit Sub

            End If

            Dim BlockDataStartAddress As AddressS = New AddressS

            ' Parola_richiesta is stored in the shared calibration state and decides whether every
            ' row must pass the block data flag check in TryReadCalibrationName.
            ApplicationState.Calibrations(deviceIndex).Parola_richiesta = ApplicationState.Calibrations(deviceIndex).ECTCommObj.CheckEuroCondition(AmmCmrStartTableRows(0), _DbCalibVnt_Editor_VariazioneRiferimento, GetMapDcpOrLegacyDefault(ContenutoMapDcp), BlockDataStartAddress)

            Dim EnableDisableDoubleUploadCalibration As Int64 = 0

            If ApplicationState.Calibrations(deviceIndex).Parola_richiesta Then

                ' When the check is required, BlockDataStartAddress must have been resolved,
                ' because the per-row offset is measured from it.
                If Not BlockDataStartAddress.IsOK Then

                    Dim messageParameters() As String = {"1"}

                    Dim messageResult As MsgBoxResult = GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 94, messageParameters)

                    abortRequested = True

                    Exit Sub

                End If

                ' For example, a table start of 0x8000 and a block data start of 0x7F00 give an
                ' offset of 0x100 (256). Each row's start minus this offset is the address of its
                ' block data flag.
                EnableDisableDoubleUploadCalibration = CLng(StartTableAddress.ReadOnlyAddressValue) - CLng(BlockDataStartAddress.ReadOnlyAddressValue)

            End If

            Dim NomeTabella As String = ""
            Dim CalibrationTabellDownloadingListCounter As Integer

            ' The loop counter is the 1-based position in the whole row array, including rows
            ' skipped as not editable. It becomes the entry's index and the fallback name.
            For CalibrationTabellDownloadingListCounter = 1 To AmmCmrStartTableRows.Length

                If Not Convert.ToBoolean(AmmCmrStartTableRows(CalibrationTabellDownloadingListCounter - 1)("EditableCalibration")) Then Continue For

                Dim CalibRow As DataRow = AmmCmrStartTableRows(CalibrationTabellDownloadingListCounter - 1)

                Dim ret As String = ""

                If CType(CalibRow("Editable"), Boolean) Then

                    Dim CategDescr As String = ""
                    Dim XcpBasedName As String = ""

                    Dim ResultOk As Boolean

                    ' The local ResultOk receives the CalibrationToBeSearchedOrAdded output, not
                    ' the function's return value.
                    If Not TryReadCalibrationName(deviceDataSet, deviceIndex, CalibRow, _DbCalibVnt_Editor_VariazioneRiferimento, ApplicationState.Calibrations(deviceIndex).Parola_richiesta, EnableDisableDoubleUploadCalibration, CalibrationTabellDownloadingListCounter, MapField, ret, CategDescr, XcpBasedName, NomeTabella, ResultOk) Then

                        ' Message 94 names the failing position only when the calibration was not
                        ' flagged as to be searched or added. A flagged calibration aborts
                        ' silently.
                        If Not ResultOk Then

                            Dim messageParameters() As String = {Trim$(Str$(CalibrationTabellDownloadingListCounter))}

                            Dim messageResult As MsgBoxResult = GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 94, messageParameters)

                        End If

                        abortRequested = True
                        ' One failed row aborts the whole collection. Entries already added stay
                        ' in the list, but the Load function then returns False.
                        Exit For

                    Else

                        If ret <> "" Then

                            ' A non-empty split name marks the device as having at least one
                            ' online calibration.
                            ColumnFlags(deviceIndex) = True

                        End If

                    End If

                Else
                    ' Both names are cleared so that a value left over from an earlier row in
                    ' NomeTabella is never added for a non-editable row.
                    ret = ""
                    NomeTabella = ""
                End If

                ' The full name read from the device wins over its split part. The split part is
                ' used only when no full name is available.
                If NomeTabella <> "" Then

                    Dim NewCalibData As CalibrationInfo

                    With NewCalibData

                        .ECURetrievedName = NomeTabella
                        ' The index is the array position, so gaps appear where rows were skipped.
                        .ProgressiveMemoryMapCalibration1BasedIndex = CalibrationTabellDownloadingListCounter

                    End With

                    calibrationList.Add(NewCalibData)

                Else
                    ' Rows that yield neither name add nothing.
                    If ret <> "" Then

                        Dim NewCalibData As CalibrationInfo

                        With NewCalibData

                            .ECURetrievedName = ret
                            .ProgressiveMemoryMapCalibration1BasedIndex = CalibrationTabellDownloadingListCounter

                        End With

                        calibrationList.Add(NewCalibData)

                    End If

                End If

            Next

        End Sub

        ''' <summary>
        ''' Resolves one row's calibration name. It returns True on success and False on an address,
        ''' flag or read failure. On success, NomeTabella holds the full name, and ret, CategDescr
        ''' and XcpBasedName hold its parts.
        ''' </summary>
        Public Function TryReadCalibrationName(ByRef deviceDataSet As DataSet, ByVal deviceIndex As Integer, ByVal rowToDownload As DataRow, ByVal _DbCalibVnt_Editor_VariazioneRiferimento As String, ByVal Cal_fm1dbPwRqst As Boolean, ByVal fm1UpCheckOffs As Int64, ByVal CalibrationTabellDownloadingListCounter As Integer, ByVal MapField As String, ByRef ret As String, ByRef CategDescr As String, ByRef XcpBasedName As String, ByRef NomeTabella As String, ByRef CalibrationToBeSearchedOrAdded As Boolean) As Boolean

            ' Setting the flag False first means every early failure reports "not to be searched
            ' or added", which lets the caller show its message.
            CalibrationToBeSearchedOrAdded = False

            ' Returns True on execution success
            ' Returns False in case of errors

            Dim ResultOk As Boolean = True

            Dim StartTableAddress As AddressS

            StartTableAddress = ApplicationState.Calibrations(deviceIndex).ECTCommObj.Get_XA_AMMStartAddress(CalibrationSession.IsOnline, _DbCalibVnt_Editor_VariazioneRiferimento, rowToDownload, "XA_AMMStartAddress")

            If Not StartTableAddress.IsOK Then

                ResultOk = False
                ' The GoTo paths return before NomeTabella is reset, so its earlier value is left
                ' as it was. The caller stops its loop on any False.
                GoTo EndFunction

            End If

            Dim addressToRead As UInt64

            If Cal_fm1dbPwRqst Then

                ' The subtraction below is converted to UInt64, so a start below the offset is
                ' rejected first. For example, start 0x00F0 with offset 0x100 would be negative.
                If CType(StartTableAddress.ReadOnlyAddressValue, Decimal) < fm1UpCheckOffs Then

                    ResultOk = False
                    GoTo EndFunction

                End If

                Dim BlockDataFlag_To_Be_Read_As_Int64 As New AddressS

                ' With start 0x8200 and offset 0x100, the flag address is 0x8100.
                BlockDataFlag_To_Be_Read_As_Int64.SetAddress(Convert.ToUInt64(CType(StartTableAddress.ReadOnlyAddressValue, Decimal) - fm1UpCheckOffs))

                Dim IncrementValueForBlockData As Boolean

                Dim SecondBlockBit As Boolean = False

                ' La riga qui di seguito é corretta in quanto la memoryMap dovrebbe essere già stata caricata deallo step chiamante
                Dim blockDataChecked As Boolean = AddressRangeChecker.CheckBlockDataFlags(deviceIndex, _DbCalibVnt_Editor_VariazioneRiferimento, CalibrationTabellDownloadingListCounter, MapField, BlockDataFlag_To_Be_Read_As_Int64, IncrementValueForBlockData, True, SecondBlockBit)

                ' A row is rejected when either the increment flag or the second block bit comes
                ' back set; the boolean result of the check itself is not consulted.
                If IncrementValueForBlockData Or SecondBlockBit Then

                    ResultOk = False
                    GoTo EndFunction

                End If

            End If

            ' The table name is reset only after the address and flag checks have passed.
            NomeTabella = ""

            Dim NewNameStructureDb As OggettoDescrittoreClassFromDatabase = New OggettoDescrittoreClassFromDatabase()

            Dim txtLungElencoCamp As Integer

            ' DB Read
            If CalibrationTreeBuilder.TrySelectCalibration(deviceDataSet, SoftwareCategory.BlockData, deviceIndex, StartTableAddress, "", NewNameStructureDb, CalibrationToBeSearchedOrAdded) Then

                ' The name's address is the table start plus the descriptor's start byte. A
                ' conversion failure is printed to debug output and makes the call fail.
                Try

                    addressToRead = Convert.ToUInt64(CType(StartTableAddress.ReadOnlyAddressValue, Decimal) + NewNameStructureDb.byte_inizio.QByte)

                Catch ex As Exception

                    CommonModuleAC.SuperDebugPrint(ex.Message)

                    ResultOk = False
                    GoTo EndFunction

                End Try

                ' The descriptor's byte length controls which branch below runs: a positive length
                ' reads the name from the device.
                txtLungElencoCamp = NewNameStructureDb.lunghezza_in_bytes.QByte

            Else
                ' When no descriptor is selected, the length 0 leads to the index-based fallback
                ' name.
                txtLungElencoCamp = 0

            End If

            ' A calibration flagged to be searched or added fails here whatever the length, and
            ' the caller then aborts without a message.
            If CalibrationToBeSearchedOrAdded Then

                ResultOk = False

            Else

                If txtLungElencoCamp > 0 Then

                    ' ResultOk follows the device read, but the name is split even when the read
                    ' fails.
                    ResultOk = ApplicationState.Calibrations(deviceIndex).ECTCommObj.SCO_ReadSWNAmeString(CalibrationSession.IsOnline, _DbCalibVnt_Editor_VariazioneRiferimento, addressToRead, txtLungElencoCamp, NomeTabella)

                    ' Nome Calibrazione
                    TalvaLor.CalibrationModule.IsolaPartiNomeTabella(NomeTabella, ret, CategDescr, XcpBasedName)

                Else

                    ResultOk = True

                    ' A counter of 0 is mapped to 1, so the fallback name is never "0".
                    Dim ModifierValue As Integer = CalibrationTabellDownloadingListCounter

                    If ModifierValue = 0 Then

                        ModifierValue = 1

                    End If

                    ' For example, counter 3 gives NomeTabella "3", which is then split the same
                    ' way as a name read from the device.
                    NomeTabella = Trim$(Str$(ModifierValue))

                    ' Nome Calibrazione
                    TalvaLor.CalibrationModule.IsolaPartiNomeTabella(NomeTabella, ret, CategDescr, XcpBasedName)

                End If

            End If

EndFunction:

            Return ResultOk

        End Function

        ''' <summary>
        ''' This follows the same flow as category one, for SbyteAreaMap. The collector takes no
        ''' abort flag; abortRequested is set only when the device read or its version check fails.
        ''' </summary>
        Public Function LoadCategoryTwoCalibrations(ByVal deviceIndex As Integer, ByVal showMessages As Boolean, ByRef calibrationList As System.Collections.Generic.List(Of CalibrationInfo)) As Boolean

            ' The result starts True, is overwritten on every path, and ends as either False or
            ' ColumnFlags.
            Dim result As Boolean = True

            calibrationList.Clear()

            Dim abortRequested As Boolean = False

            Dim editableRows As DataRow() = New DataRow() {}
            ' The SbyteAreaMap count is refreshed before the editor limit is read, as in the
            ' BlockData path.
            UpdateEditableCalibrationCount(deviceIndex, SoftwareCategory.SbyteAreaMap, editableRows)

            Dim maxEditorCount As Integer = ApplicationState.Calibrations(deviceIndex).GetMaxOnLineEditorEnabledCalibrationCount

            ' The same non-short-circuit gate applies: any failing condition returns False and
            ' leaves the editor and ColumnFlags untouched.
            If maxEditorCount = 0 Or Not CalibrationSession.IsOnline Or ApplicationState.Calibrations(deviceIndex).BasicCalibrationInfo.TabelType = 0 Then

                result = False

            Else

                ApplicationState.CalibrationEditors(deviceIndex).Enabled = False

                Dim selectedDeviceName As String = ApplicationState.Calibrations(deviceIndex).Device_selezionato_fullPathDeviceName

                Dim deviceDataSet As DataSet = New DataSet
                Dim macroFlagA As Boolean = False
                Dim macroFlagB As Boolean = False
                Dim macroMessage As String = ""

                Dim variantFlag As Boolean = False

                Dim macroResult As Boolean = False

                Dim macroFlagC As Boolean = False

                ' The device macro read and the version check gate the collector here too. Either
                ' failure marks an abort.
                If ApplicationState.Calibrations(deviceIndex).CalibJalvaNoObj.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, deviceDataSet, CleanMultiDeviceSuffix(ApplicationState.Calibrations(deviceIndex).Device_selezionato_fullPathDeviceName), macroResult, macroFlagA, macroFlagB, macroMessage, Not StartupModule.DeviceAlterFlag, variantFlag, macroFlagC, False, True) Then

                    If CalibrationManager.CheckDatabaseVersion(deviceDataSet, False) Then

                        ' Problems inside this collector can only end collection early without an
                        ' abort, so the result then depends on ColumnFlags alone.
                        CollectCategoryTwoCalibrations(deviceIndex, deviceDataSet, variantFlag, showMessages, calibrationList)

                    Else
                        abortRequested = True
                    End If

                Else
                    abortRequested = True
                End If

                deviceDataSet.Dispose()

                If abortRequested Then

                    ColumnFlags(deviceIndex) = False ' Finita analisi di questo processore prevedo nessuna calibrazione on line. Segnalo cmq questa condizione in quanto dA questa funzione si esce solo se l'utente non ha intenzione di procedere con le successive operazioni. 

                End If

                ' ColumnFlags is never cleared here without an abort, so an earlier True can carry
                ' into this result.
                result = ColumnFlags(deviceIndex)

                ApplicationState.CalibrationEditors(deviceIndex).Enabled = True

            End If

            Return result

        End Function

        ''' <summary>
        ''' Fills calibrationList with SbyteAreaMap calibrations. It uses the same setup and
        ''' description pass as the BlockData collector, but takes its names from the row position
        ''' instead of reading them from the device.
        ''' </summary>
        Private Sub CollectCategoryTwoCalibrations(ByVal deviceIndex As Integer, ByVal deviceDataSet As DataSet, ByVal variantFlag As Boolean, ByVal showMessages As Boolean, ByVal calibrationList As System.Collections.Generic.List(Of CalibrationInfo))

            Dim _DbCalibVnt_Editor_VariazioneRiferimento As String = ""

            DeviceSettingsLoader.LoadDeviceSettings(deviceIndex, deviceDataSet, variantFlag, _DbCalibVnt_Editor_VariazioneRiferimento, ApplicationState.Calibrations(deviceIndex).Device_selezionato_fullPathDeviceName)

            Dim exitRequested As Boolean = False

            ' As with BlockData, only online sessions with TabelType 1 continue, and other values
            ' return without a message.
            If CalibrationSession.IsOnline And ApplicationState.Calibrations(deviceIndex).BasicCalibrationInfo.TabelType = 1 Then

                Dim AddrS_ As AddressS = ApplicationState.Calibrations(deviceIndex).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(CalibrationSession.IsOnline, _DbCalibVnt_Editor_VariazioneRiferimento, False, True)

                ApplicationState.Calibrations(deviceIndex).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = ApplicationState.Calibrations(deviceIndex).Device_selezionato_fullPathDeviceName

                If Not AddrS_.IsOK Then

                    If showMessages Then

                        ApplicationState.Calibrations(deviceIndex).ECTCommObj.MessaggioProblemaComunicazione(_DbCalibVnt_Editor_VariazioneRiferimento, StartupModule.ResourceDataSet, ApplicationState.LanguageIndex, "", False)

                    End If

                    exitRequested = True

                End If

            Else

                exitRequested = True

            End If

            If exitRequested Then

                Exit Sub

            End If

            Dim MemoryMapTable As DataTable = deviceDataSet.Tables("MemoryMap")

            Dim AmmCmrStartTableRows() As DataRow = New DataRow() {}

            Dim CalibrationTypeCountFromDb As CalibrationTypeCount = New CalibrationTypeCount

            ' The rows and counts are gathered for SbyteAreaMap, and the description array below
            ' is filled from them in the same way as for BlockData.
            ApplicationState.Calibrations(deviceIndex).CalibJalvaNoObj.RicavaInsiemi_download_upload_editable_exportable(deviceDataSet.Tables("MemoryMap"), SoftwareCategory.SbyteAreaMap, "", AmmCmrStartTableRows, CalibrationTypeCountFromDb)

            ' With no editable calibration the method returns with an empty list; no abort exists
            ' in this collector.
            If CalibrationTypeCountFromDb.EditableCalibrationCount = 0 Then

                Exit Sub

            End If

            Dim CategoryAndExtCalibration1BasedCounter As Integer = 0

            ' Slots are numbered by editable rows only, and the array grows by the same rule as
            ' the BlockData pass.
            For rowIndex As Integer = 1 To AmmCmrStartTableRows.Length

                If Not Convert.ToBoolean(AmmCmrStartTableRows(rowIndex - 1)("EditableCalibration")) Then Continue For

                CategoryAndExtCalibration1BasedCounter += 1

                If Not (ApplicationState.Calibrations(deviceIndex).CategoryAndExtCalibration1BasedArray.Length > CategoryAndExtCalibration1BasedCounter) Then

                    ReDim Preserve ApplicationState.Calibrations(deviceIndex).CategoryAndExtCalibration1BasedArray(CategoryAndExtCalibration1BasedCounter + 1)

                End If

                If deviceDataSet.Tables("MemoryMap").Columns.Contains("DescL" & Trim$(Str$(ApplicationState.LanguageIndex))) Then

                    ApplicationState.Calibrations(deviceIndex).CategoryAndExtCalibration1BasedArray(CategoryAndExtCalibration1BasedCounter) = CStr(AmmCmrStartTableRows(rowIndex - 1)("DescL" & Trim$(Str$(ApplicationState.LanguageIndex))))

                Else

                    ApplicationState.Calibrations(deviceIndex).CategoryAndExtCalibration1BasedArray(CategoryAndExtCalibration1BasedCounter) = ""

                End If

            Next

            Dim CalibrationName As String = ""
            Dim ChosenCalibrationLowerCase As String = ""
            Dim ChosenCalibrationUpperCase As String = ""

            ' Unlike the BlockData loop, this loop does not skip rows whose EditableCalibration is
            ' False. Only the Editable column decides whether a name is produced.
            For CalibrationTabellDownloadingListCounter As Integer = 1 To AmmCmrStartTableRows.Length

                Dim CalibRow As DataRow = AmmCmrStartTableRows(CalibrationTabellDownloadingListCounter - 1)

                Dim ret As String = ""

                If CType(CalibRow("Editable"), Boolean) Then

                    ' The only input is the row position. The upper-case chosen name and ret come
                    ' back from SplitNameFromIndex.
                    Call SplitNameFromIndex(CalibrationTabellDownloadingListCounter, ret, CalibrationName, ChosenCalibrationLowerCase, ChosenCalibrationUpperCase)

                    If ret <> "" Then

                        ColumnFlags(deviceIndex) = True

                    End If

                Else
                    ret = ""
                    ' ChosenCalibrationUpperCase is declared outside the loop, so it is cleared
                    ' here to stop a previous row's name from being added for this row.
                    ChosenCalibrationUpperCase = ""
                End If

                ' The upper-case chosen name is preferred, and ret is used only when it is empty.
                If ChosenCalibrationUpperCase <> "" Then

                    Dim NewCalibData As CalibrationInfo

                    With NewCalibData

                        .ECURetrievedName = ChosenCalibrationUpperCase
                        .ProgressiveMemoryMapCalibration1BasedIndex = CalibrationTabellDownloadingListCounter

                    End With

                    calibrationList.Add(NewCalibData)

                Else
                    If ret <> "" Then

                        Dim NewCalibData As CalibrationInfo

                        With NewCalibData

                            .ECURetrievedName = ret
                            ' The index is again the 1-based position in the full row array.
                            .ProgressiveMemoryMapCalibration1BasedIndex = CalibrationTabellDownloadingListCounter

                        End With

                        calibrationList.Add(NewCalibData)

                    End If

                End If

            Next

        End Sub

        ''' <summary>
        ''' Follows the same gate, device read and ColumnFlags result as the other Load functions,
        ''' for AscInAreaMap. BuildCalibrationList receives the abort flag and can set it.
        ''' </summary>
        Public Function LoadCategoryFourCalibrations(ByVal deviceIndex As Integer, ByVal showMessages As Boolean, ByRef calibrationList As System.Collections.Generic.List(Of CalibrationInfo)) As Boolean

            Dim result As Boolean = True

            calibrationList.Clear()

            Dim abortRequested As Boolean = False

            Dim editableRows As DataRow() = New DataRow() {}
            ' The AscInAreaMap editable count is refreshed before the editor limit below is read.
            UpdateEditableCalibrationCount(deviceIndex, SoftwareCategory.AscInAreaMap, editableRows)

            Dim maxEditorCount As Integer = ApplicationState.Calibrations(deviceIndex).GetMaxOnLineEditorEnabledCalibrationCount

            If maxEditorCount = 0 Or Not CalibrationSession.IsOnline Or ApplicationState.Calibrations(deviceIndex).BasicCalibrationInfo.TabelType = 0 Then

                result = False

            Else

                ApplicationState.CalibrationEditors(deviceIndex).Enabled = False

                Dim selectedDeviceName As String = ApplicationState.Calibrations(deviceIndex).Device_selezionato_fullPathDeviceName

                Dim deviceDataSet As DataSet = New DataSet
                Dim macroFlagA As Boolean = False
                Dim macroFlagB As Boolean = False
                Dim macroMessage As String = ""

                Dim variantFlag As Boolean = False

                Dim macroResult As Boolean = False

                Dim macroFlagC As Boolean = False

                If ApplicationState.Calibrations(deviceIndex).CalibJalvaNoObj.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, deviceDataSet, CleanMultiDeviceSuffix(ApplicationState.Calibrations(deviceIndex).Device_selezionato_fullPathDeviceName), macroResult, macroFlagA, macroFlagB, macroMessage, Not StartupModule.DeviceAlterFlag, variantFlag, macroFlagC, False, True) Then

                    If CalibrationManager.CheckDatabaseVersion(deviceDataSet, False) Then

                        ' Collection is delegated to BuildCalibrationList, which can set
                        ' abortRequested and so make this call return False.
                        BuildCalibrationList(deviceIndex, deviceDataSet, variantFlag, showMessages, calibrationList, abortRequested)

                    Else
                        abortRequested = True
                    End If

                Else
                    abortRequested = True
                End If

                deviceDataSet.Dispose()

                If abortRequested Then

                    ColumnFlags(deviceIndex) = False ' Finita analisi di questo processore prevedo nessuna calibrazione on line. Segnalo cmq questa condizione in quanto dA questa funzione si esce solo se l'utente non ha intenzione di procedere con le successive operazioni. 

                End If

                ' Without an abort, the result is the device's ColumnFlags value after collection.
                result = ColumnFlags(deviceIndex)

                ' The editor is re-enabled only on this branch; the early False above never
                ' disabled it.
                ApplicationState.CalibrationEditors(deviceIndex).Enabled = True

            End If

            Return result

        End Function

    End Module
End Namespace
