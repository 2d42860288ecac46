' Scans a device key for a matching calibration file and reads ECU calibration selectors.
' ScanForDevices loads the expanded device list and tries each multi-device variant of the key,
' skipping the key's own file. It stops at the first variant whose device properties report no
' source error and a valid static table address, then always reads the key's own file as a
' baseline. GetCurrentDescriptorECU reads selector values from the live ECU at an address built
' from IndirizzoAssolutoCalibrazioneSelezionataPerIndagineDescrittoreDiCalibrazioneScaricabile.
' GetCurrentDescriptorFILE decodes the same selector values from a calibration byte buffer.
Imports System.IO
Imports System.Windows.Forms
Imports VallaLin
Imports ECTDbClassLibrary
Imports GallaNor
Imports LandaVik
Imports LandaVik.LorneNex
Imports IxneLor

Namespace TalvaLor

    ''' <summary>
    ''' Classe generale per la creazione di macro, programming ed elaborazione delle varie path-way diagnostiche.
    ''' </summary>
    Public Class ECTScanForDevice
        Implements IDisposable

        ' Track whether Dispose has been called.
        Protected disposed As Boolean = False

        ''' <summary>
        ''' Lines that Get_Properties_ByDeviceName may use; rebuilt on each ScanForDevices call.
        ''' </summary>
        Private CurrentEnabledLineList As List(Of String)
        ''' <summary>
        ''' Set only by the constructor and passed to every device-macro read.
        ''' </summary>
        Private RemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
        ''' <summary>
        ''' Queried for CAN ISO FD support and passed to device-macro reads and property lookups.
        ''' </summary>
        Private Remotable32AgentInterfaceObj As Remotable32AgentInterface.IRemotable32AgentInterface
        Private MyForm As Form

        'gestisce la scansione delle ecu 
        'restituisce le ecu trovate 
        'AlterParameter controls of the recognition alter resume query this function retrieve a "similar" SA without CheckSum e.g. a PF recognition call must found SA from PF database only
        Public Function ScanForDevices(ByVal ECTCommObj As SyneBex, ByVal JalvaNoObj As JalvaNo,
                              ByVal MyTitle As String, ByVal AlterParameter As AlterDeviceEnum,
                              ByVal DeviceKey As String, ByRef FoundSourceIDValue As String, ByRef FoundDeviceIndex As Integer,
                              ByRef EcuInfoIsValid As Boolean) As Boolean

            '----------------------------------------------------------------------------------------
            ' List of supported "Esiste dispositivo" query line
            '----------------------------------------------------------------------------------------
            CurrentEnabledLineList = New List(Of String) From {CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.DISABLED), CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.CAN_ISO), CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.KLINE)}
            ' CAN_ISO_FD is added only when the agent reports that it handles it, so the list has
            ' either three or four entries.
            If Remotable32AgentInterfaceObj.CANISOFD_Is_Handled() Then
                CurrentEnabledLineList.Add(CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.CAN_ISO_FD))
            End If

            Dim retval As Boolean = False
            ' Cleared first so every failing path returns an empty source ID; FoundDeviceIndex is
            ' left untouched unless a match is found.
            FoundSourceIDValue = ""

            ' Rows of this table are later addressed by position between MyStartIndex and
            ' MyEndIndex and read for their OriginalDeviceIndex and DeviceName columns.
            Dim MyDataTable As DataTable = JalvaNoObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(
                RemotableDatabaseManagementInterfaceObj, Remotable32AgentInterfaceObj, AlterParameter, MyTitle, False, False, False)

            '------------------------------------------------------------------
            'verifica ESISTENZA DISPOSITIVO E IDENTITA
            '------------------------------------------------------------------

            Dim CurrentDeviceFilename As String
            Dim MyStartIndex As Integer
            Dim MyEndIndex As Integer
            Dim MyRecordCount As Integer
            Dim DeviceKeyIsInEngineeringMode As Boolean

            ' An empty key, or a key not in DevIDVAR, skips all matching and returns False.
            If DeviceKey <> "" Then
                If ECTCommObj.DevIDVAR.ContainsKey(DeviceKey) Then
                    CurrentDeviceFilename = ECTCommObj.DevIDVAR(DeviceKey).GetDeviceFileFullRealPathWITHMultiDeviceID
                    Dim CurrentEcuInfo As String = ECTCommObj.DevIDVAR(DeviceKey).EcuInfo

                    'First look for a device match
                    Dim DeviceIndex As Integer = JalvaNoObj.GetDevice_BaseIndex_FromDeviceIDInAnyForm(CurrentDeviceFilename)
                    ' A negative index means no base device matches the key's file name, and the
                    ' scan ends with False.
                    If DeviceIndex >= 0 Then
                        'A device match is found

                        Dim ExtendedDeviceFilePath As String = ECTCommObj.DevIDVAR(DeviceKey).GetDeviceFileFullRealPathWithOUTMultiDeviceID
                        ' The path without the multi-device ID must exist on disk; otherwise
                        ' neither the variants nor the baseline are read.
                        If File.Exists(ExtendedDeviceFilePath) Then

                            'cerca nel DataTable un gruppo di device

                            JalvaNoObj.GetIndexRangeOdDeviceKeyInExpandedList(MyDataTable, DeviceKey, MyStartIndex, MyEndIndex)
                            ' Both ends are inclusive, so a range from 3 to 5 gives 3 records.
                            MyRecordCount = MyEndIndex - MyStartIndex + 1

                            Dim MyBF As BarForm = Nothing
                            ' The progress bar is shown only when the key maps to more than one
                            ' row; with a single row MyBF stays Nothing and every bar update is
                            ' skipped.
                            If MyRecordCount > 1 Then

                                MyBF = New BarForm(DeviceKey)
                                MyBF.Show()
                                MyBF.Refresh()
                                MyBF.SetMax(MyRecordCount, False)
                                MyBF.MyMessageVisibility(True)
                                MyBF.SetMessage("")
                                MyBF.MyNumberVisibility(True)
                                ' Lets the bar paint, because the scan runs on the UI thread.
                                Application.DoEvents()
                            End If

                            Dim MyDataSet As DataSet
                            Dim AssemblyVersionIsValid As Boolean = False
                            Dim DataOraIsValid As Boolean = False
                            Dim ChecksumIsValid As Boolean = False
                            Dim DIMx As String = ""
                            Dim EXCLUDE_FROM_BACKWARD_COMPATIBILITY_FILTER As Boolean

                            Dim CurrentDeviceFileNameWITHMultiDeviceID As String
                            Dim OriginalDeviceFileName As String
                            Dim MultiDeviceID As String
                            ' Tries the variants in table order; the first one that validates
                            ' wins.
                            For MyIndex As Integer = MyStartIndex To MyEndIndex

                                MyDataSet = New DataSet
                                Dim OriginalDeviceIndex As Integer = CInt(MyDataTable.Rows(MyIndex)("OriginalDeviceIndex"))
                                OriginalDeviceFileName = JalvaNoObj.GetDevice_FullPath_InBaseForm_WithoutELF_FromDeviceIndex(OriginalDeviceIndex)
                                CurrentDeviceFileNameWITHMultiDeviceID = JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(OriginalDeviceIndex)
                                Dim CurrentDeviceName As String = CStr(MyDataTable.Rows(MyIndex)("DeviceName"))
                                MultiDeviceID = JalvaNoObj.ExtractMultiDeviceID(CurrentDeviceName)

                                ' The row's multi-device ID is inserted so the name has the same
                                ' form as CurrentDeviceFilename and the Select Case can compare
                                ' them.
                                CurrentDeviceFileNameWITHMultiDeviceID = JalvaNoObj.InsertMultiDeviceId(CurrentDeviceFileNameWITHMultiDeviceID, MultiDeviceID)

                                ' The variant that equals the key's own file is skipped here and
                                ' read after the loop into ExtendedDataSet.
                                Select Case CurrentDeviceFileNameWITHMultiDeviceID
                                    Case CurrentDeviceFilename
                                        'the current device is read after the loop
                                    Case Else
                                        Dim ItemIsInEngineeringMode As Boolean = False
                                        Dim ItemExcludeFromBackwardCompatibilityFilter As Boolean = False

                                        ' The multi-device suffix is removed for the file read,
                                        ' while the full name with the ID is still passed to the
                                        ' property lookup below.
                                        If JalvaNoObj.MyRead_DEVICE_MACRO(
                                                RemotableDatabaseManagementInterfaceObj, Remotable32AgentInterfaceObj, AlterParameter, MyDataSet, ECTDeviceFunctions.CleanMultiDeviceSuffix(CurrentDeviceFileNameWITHMultiDeviceID),
                                                AssemblyVersionIsValid, DataOraIsValid, ChecksumIsValid, DIMx,
                                                False, ItemIsInEngineeringMode, ItemExcludeFromBackwardCompatibilityFilter, False, True) Then

                                            If MyBF IsNot Nothing Then
                                                MyBF.SetMessage(Path.GetFileName(CurrentDeviceFileNameWITHMultiDeviceID))
                                                MyBF.UpdateNumber(MyIndex - MyStartIndex + 1, -1)
                                                Application.DoEvents()
                                            End If

                                            If MyDataSet.Tables.Contains("PrgProgrammerHeader") Then
                                                ' Compares the header's EcuInfo with the key's
                                                ' EcuInfo. Because this runs for each candidate that
                                                ' reads, the caller sees the result of the last one
                                                ' read.
                                                EcuInfoIsValid = StringaNonNull(MyDataSet.Tables("PrgProgrammerHeader").Rows(0)("EcuInfo")) = CurrentEcuInfo
                                            Else
                                                'doesn't matter
                                                EcuInfoIsValid = True
                                            End If

                                            ' Preset to NOT_FOUND so that a NO_ERROR after the
                                            ' next call can only have been written by that call.
                                            ECTCommObj.DevIDVAR(DeviceKey).SourceError = SourceError.NOT_FOUND
                                            Dim DeviceIsValid As Boolean = False
                                            DeviceProperties.Get_Properties_ByDeviceName(Remotable32AgentInterfaceObj, JalvaNoObj, ECTCommObj, CurrentEnabledLineList, True, DeviceIsValid, True, True, MyDataSet, ItemIsInEngineeringMode, CurrentDeviceFileNameWITHMultiDeviceID, DeviceKey)

                                            ' Both the source error and the static table start
                                            ' address must be good for a candidate to count as
                                            ' found.
                                            If ECTCommObj.DevIDVAR(DeviceKey).SourceError = SourceError.NO_ERROR And ECTCommObj.DevIDVAR(DeviceKey).StaticTableStartAddress.IsOK Then
                                                retval = True
                                                FoundSourceIDValue = ECTCommObj.DevIDVAR(DeviceKey).SourceIDValue
                                                ' The index is the table's OriginalDeviceIndex, not
                                                ' the loop position.
                                                FoundDeviceIndex = OriginalDeviceIndex
                                                Exit For
                                            End If
                                        End If

                                        ' Each pass gets a fresh DataSet, so the one from this
                                        ' pass is released here.
                                        MyDataSet.Dispose()

                                        If MyBF IsNot Nothing Then
                                            ' Escape stops trying further variants, but the
                                            ' baseline read below still runs.
                                            If MyBF.EscapeInProgressBar Then
                                                Exit For
                                            End If
                                        End If
                                End Select
                            Next
                            If MyBF IsNot Nothing Then
                                MyBF.Close()
                                MyBF.Dispose()
                            End If

                            'recupera la baseline per compilare DEVICE_DEVICESTATUS_ASSUMED
                            Dim ExtendedDataSet As New DataSet
                            ' Reset before the read, which fills it by reference.
                            EXCLUDE_FROM_BACKWARD_COMPATIBILITY_FILTER = False

                            ' Runs whether a variant matched, none matched or the scan was
                            ' escaped, and fills DeviceKeyIsInEngineeringMode for the call below.
                            If JalvaNoObj.MyRead_DEVICE_MACRO(
                                    RemotableDatabaseManagementInterfaceObj, Remotable32AgentInterfaceObj, AlterParameter, ExtendedDataSet, ECTDeviceFunctions.CleanMultiDeviceSuffix(CurrentDeviceFilename),
                                    AssemblyVersionIsValid, DataOraIsValid, ChecksumIsValid, DIMx,
                                    False, DeviceKeyIsInEngineeringMode, EXCLUDE_FROM_BACKWARD_COMPATIBILITY_FILTER, False, True) Then

                                Dim DeviceIsValidForExtendedDeviceFilePath As Boolean = False
                                ' Applies the main-device properties from the key's own file, so
                                ' DevIDVAR for the key is updated after any variant checks.
                                DeviceProperties.Get_MainDevice_Properties_ByDeviceName(Remotable32AgentInterfaceObj, JalvaNoObj, ECTCommObj, CurrentEnabledLineList, True, DeviceIsValidForExtendedDeviceFilePath, True, True, ExtendedDataSet, DeviceKeyIsInEngineeringMode,
                                    CurrentDeviceFilename, DeviceKey)
                            End If

                            ExtendedDataSet.Dispose()

                        End If
                    End If
                End If
            End If

            ' True only if the loop exited on a validated variant.
            Return retval
        End Function

        ''' <summary>
        ''' Returns every selector ID whose value read from the live ECU matches, upper-cased;
        ''' SelectorIsEnabled tells whether any selector could be read at all.
        ''' </summary>
        Public Function GetCurrentDescriptorECU(on_line_mode As Boolean, ECTCommObj As SyneBex, JalvaNoObj As JalvaNo, DeviceBaseName As String, db As DataSet, category As SoftwareCategory, AbsoluteNotFilteredMemoryMap1BasedIndex As Integer, ByRef SelectorIsEnabled As Boolean) As List(Of String)
            ' Stays False unless at least one device read succeeds, so the caller can tell "no
            ' selector" from "no match".
            SelectorIsEnabled = False

            Dim retval As New List(Of String)

            'Identificatori su file
            If db.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then

                ' Only calibration types of the requested category are checked.
                Dim MyRows As DataRow() = db.Tables("CalibrationTypes").Select("Category=" & category)
                For i As Integer = 0 To MyRows.Length - 1
                    Dim MyRow As DataRow = MyRows(i)

                    Dim CurrentElement = CStr(MyRow("ID")) 'caso in cui c'è un unico checksum da cercare a prescindere dall'indirizzo

                    ' Each row has its own Try, so a bad row, for example a DBNull that CStr or
                    ' CInt cannot convert, is skipped and the next row is still checked.
                    Try
                        'selettore dell'identificativo
                        Dim fieldContent As String = CStr(MyRow("SelectorVariableOffset"))
                        Dim SelectorSize As Integer = CInt(MyRow("SelectorVariableSize"))

                        'confronto
                        Dim SelectorValue As Integer = CInt(MyRow("SelectorVariableValue"))

                        'identifica universalmente la variabile di selezione della mappa
                        If (fieldContent <> "") And (SelectorSize > 0) Then

                            Dim MyID_EcuType_Address As New AddressS

                            ' The memory-map start is computed again for every row with the same
                            ' arguments, so every row uses the same base.
                            MyID_EcuType_Address = IndirizzoAssolutoCalibrazioneSelezionataPerIndagineDescrittoreDiCalibrazioneScaricabile(on_line_mode, ECTCommObj, JalvaNoObj, DeviceBaseName, db, category, AbsoluteNotFilteredMemoryMap1BasedIndex)

                            If MyID_EcuType_Address.IsOK Then
                                Dim AMM_StartAddress As AddressS = ECTCommObj.Get_XA_AMMStartAddress(on_line_mode, DeviceBaseName, MyRow, "SelectorVariableOffset")

                                If AMM_StartAddress.IsOK Then
                                    Dim BuffRead(-1) As Byte
                                    Dim UDSError As Integer
                                    Dim ReadValue As ULong

                                    ' The read address is the map start plus the selector offset,
                                    ' for example 1000 plus 16 gives 1016, and SelectorSize bytes
                                    ' are read into ReadValue.
                                    If ECTCommObj.SCO_ReadDataCAN(on_line_mode, DeviceBaseName, MyID_EcuType_Address.ReadOnlyAddressValue + AMM_StartAddress.ReadOnlyAddressValue, SelectorSize, UDSError, ReadValue, BuffRead) Then
                                        ' Set on any successful read, even if the value then fails
                                        ' to match.
                                        SelectorIsEnabled = True
                                        If ReadValue = SelectorValue Then
                                            ' Every matching row is added, so more than one ID can
                                            ' be returned.
                                            retval.Add(CurrentElement.ToUpper)
                                        End If
                                    End If
                                End If
                            End If

                        End If

                    Catch ex As Exception
                        ' Only the message is printed; nothing is rethrown and the scan goes on.
                        SuperDebugPrint(ex.Message)

                    End Try

                Next
            End If
            Return retval
        End Function

        ''' <summary>
        ''' Gives the start address of the selected calibration's memory-map entry. It is usable
        ''' only when the category has downloadable calibrations, the static table start can be
        ''' read, and MemoryMap has an XA_AMMStartAddress column.
        ''' </summary>
        Public Function IndirizzoAssolutoCalibrazioneSelezionataPerIndagineDescrittoreDiCalibrazioneScaricabile(on_line_mode As Boolean, ECTCommObj As SyneBex, JalvaNoObj As JalvaNo, DeviceBaseName As String, db As DataSet, category As SoftwareCategory, AbsoluteNotFilteredMemoryMap1BasedIndex As Integer) As AddressS
            'Si usa per validare la presenza di una calibrazione e implicitamente, quando i dati della memory map non sono letteralmente corretti, per correggere gli indirizzi stessi

            '=> c'è necessita di avere l'indirizzo di inizio mappa per calcolare tutti gli scostamenti
            'questa funzione deve quindi essere richiamata per valutare che ci sia un indirizzo di inizio tabella statica, poi 
            'in questo caso si cerca che ci siano tabelle download che, se presenti indicano anche la presenza dei 2 indirizzi

            Dim CurrentMmap_startAddress As New AddressS
            ' This initialized value is what every early exit returns, so callers test IsOK before
            ' using the result.
            CurrentMmap_startAddress.Initialize()

            Dim xx01 As New AddressS
            Dim xx02 As New AddressS

            ' Called on the opened database before the memory map is examined.
            ECTCommObj.GetMapSwitchFieldContent(db)

            Dim CpVersion = ECTCommObj.DevIDVAR(DeviceBaseName).CpVersion

            'controlla la mappa della periferica e ricava il codice dell'area di calibrazione solo per default come PRIMO E ULTIMO INDIRIZZO DOWNLOADABLE di ULTIMA TIPOLOGIA DI CALIBRAZIONE
            ECTCommObj.ContenutoCampoMapDcpFromOpenedDatabase(db)
            ' orizzonte calibrazione inizio = startAddress + xlunghezza "AppMap" se c'è almeno un indirizzo validato download e upload allora c'è la tabella corrispondente
            Dim MemoryMapDataTable As DataTable = db.Tables("MemoryMap")
            ' Starts empty and is filled by reference with the memory-map rows for the category.
            Dim MemoryMapRows() As DataRow = {}
            Dim CalibrationTypeCount As New CalibrationTypeCount
            JalvaNoObj.RicavaInsiemi_download_upload_editable_exportable(db.Tables("MemoryMap"), category, "", MemoryMapRows, CalibrationTypeCount)

            ' With no downloadable calibration of this category there is no table to address, so
            ' the initialized value is returned.
            If CalibrationTypeCount.DownloadableCalibrationCount = 0 Then
                Return CurrentMmap_startAddress
            End If

            'legge l'indirizzo della tabella statica della periferica
            If ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(on_line_mode, DeviceBaseName, False, True).IsOK = False Then
                Return CurrentMmap_startAddress
            End If

            If MemoryMapDataTable.Columns.Contains("XA_AMMStartAddress") Then
                ' The index is 1-based, so an index of 1 selects MemoryMapRows(0); without the
                ' column the initialized value is returned.
                CurrentMmap_startAddress = ECTCommObj.Get_XA_AMMStartAddress(on_line_mode, DeviceBaseName, MemoryMapRows(AbsoluteNotFilteredMemoryMap1BasedIndex - 1), "XA_AMMStartAddress")
            End If

            Return CurrentMmap_startAddress
        End Function

        ''' <summary>
        ''' Decodes each selector for the category from a calibration buffer and returns the ID of
        ''' the first match, or an empty string if none match.
        ''' </summary>
        Public Function GetCurrentDescriptorFILE(on_line_mode As Boolean, ECTCommObj As SyneBex, DeviceBaseName As String, db As DataSet, category As Integer, CalibrationBuffer() As Byte, ByRef SelectorIsEnabled As Boolean) As String
            SelectorIsEnabled = False
            'Identificatori su file
            If db.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then

                ' Only rows whose Category equals the given number are checked.
                Dim MyRows As DataRow() = db.Tables("CalibrationTypes").Select("Category=" & category)
                For i As Integer = 0 To MyRows.Length - 1
                    Dim MyRow As DataRow = MyRows(i)

                    Dim CurrentElement = CStr(MyRow("ID")) 'caso in cui c'è un unico checksum da cercare a prescindere dall'indirizzo

                    Try
                        'selettore dell'identificativo
                        Dim fieldContent As String = CStr(MyRow("SelectorVariableOffset"))
                        Dim SelectorSize As Integer = CInt(MyRow("SelectorVariableSize"))

                        'confronto
                        Dim SelectorValue As Integer = CInt(MyRow("SelectorVariableValue"))

                        'identifica universalmente la variabile di selezione della mappa
                        If (fieldContent <> "") And (SelectorSize > 0) Then

                            ' Here the address is used directly as an offset into
                            ' CalibrationBuffer, with no memory-map base added.
                            Dim AMM_StartAddress As AddressS = ECTCommObj.Get_XA_AMMStartAddress(on_line_mode, DeviceBaseName, MyRow, "SelectorVariableOffset")

                            If AMM_StartAddress.IsOK Then

                                ' Holds SelectorSize plus one bytes, so the copied bytes sit at
                                ' positions 1 to SelectorSize and position 0 stays unused.
                                Dim BuffRead(-1 + SelectorSize + 1) As Byte
                                ' ConstrainedCopy throws if the offset and size run past the
                                ' buffer; the outer Catch then skips the row.
                                Array.ConstrainedCopy(CalibrationBuffer, CInt(AMM_StartAddress.ReadOnlyAddressValue), BuffRead, 1, SelectorSize)
                                Dim ReadValue As ULong
                                Dim k As Integer

                                Try
                                    ReadValue = 0
                                    ' With LSBMSB the last byte is most significant: bytes 1 and 2
                                    ' give 2*256+1=513.
                                    If ECTCommObj.DevIDVAR(DeviceBaseName).LSBMSB Then
                                        ' After the loop k is 1, so the add after it takes the
                                        ' least significant byte; with size 1 the loop does not
                                        ' run and the value is byte 1.
                                        For k = SelectorSize To 2 Step -1
                                            ReadValue += BuffRead(k)
                                            ReadValue *= 256
                                        Next k
                                        ' Adds the last remaining byte, which is byte 1 here.
                                        ReadValue += BuffRead(k)
                                    Else
                                        ' Big-endian order: bytes 1 and 2 give 1*256+2=258;
                                        ' afterwards k is SelectorSize, so the add below takes the
                                        ' last byte.
                                        For k = 1 To CShort(SelectorSize - 1)
                                            ReadValue += BuffRead(k)
                                            ReadValue *= 256
                                        Next k
                                        ReadValue += BuffRead(k)
                                    End If

                                    ' Set once a value has been decoded, whether or not it
                                    ' matches.
                                    SelectorIsEnabled = True

                                    If ReadValue = SelectorValue Then
                                        ' Returns the first match; later rows are not checked, and
                                        ' unlike the ECU version the ID is not upper-cased.
                                        Return CurrentElement
                                    End If

                                Catch
                                    ' A failure while building the value, such as an arithmetic
                                    ' overflow for a large size, is ignored and the next row is
                                    ' checked.
                                    ReadValue = 0
                                End Try
                            End If
                        End If

                    Catch ex As Exception
                        ' Only the message is printed, and the loop goes on with the next row.
                        SuperDebugPrint(ex.Message)
                    End Try

                Next
            End If

            ' An empty string means no selector matched; check SelectorIsEnabled to tell whether
            ' any selector was decoded.
            Return ""
        End Function

#Region "IDisposable Support"

        ''' <summary>
        ''' ScanForDevices calls the agent interface without a check, so both interfaces must be
        ''' set before scanning.
        ''' </summary>
        Public Sub New(ByVal in_MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, in_MyRemotable32AgentInterfaceObj As Remotable32AgentInterface.IRemotable32AgentInterface)
            RemotableDatabaseManagementInterfaceObj = in_MyRemotableDatabaseManagementInterfaceObj
            Remotable32AgentInterfaceObj = in_MyRemotable32AgentInterfaceObj

        End Sub

        ''' <summary>
        ''' Calls the overridable Dispose with True, then removes the object from the finalization
        ''' queue.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)

            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' The class holds nothing of its own to release, so this only records that Dispose ran.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposed Then
            End If
            ' Set on every call, so calling Dispose again leaves the flag True.
            Me.disposed = True
        End Sub

#End Region
    End Class
End Namespace
