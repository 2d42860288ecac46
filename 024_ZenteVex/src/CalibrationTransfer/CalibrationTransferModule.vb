' Reads one calibration area from a connected ECU into a byte buffer and, unless it is only
' verifying, writes that buffer to a calibration file that the user chooses or that the caller
' gives for offline use. DownloadCalibration loads the device definition, then
' ReadSingleDeviceCalibration resolves addresses, length and flash state through the private
' helpers in a fixed order, stopping at the first failure with a numeric code. The downloaded
' bytes are hashed, optionally stamped with the file name, and saved. For main calibrations they
' are then merged with fuel and boost learn values read back from the ECU, and the checksum is
' recomputed with a save after each change. The ECU link, the offline switch and the enable
' settings are shared state read from DeviceSetupModule, while FillCalibrationIds separately lists
' calibration type IDs per category for callers.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports AppSession
Imports CalibrationUtilities
Imports DeviceAuthentication
Imports DeviceGridHelpers
Imports EcuInterfaceControl
Imports TalvaLor
Imports ZalreTra
Imports ECTDbClassLibrary
Imports GallaNor
Imports LandaVik
Imports LandaVik.LorneNex
Imports IxneLor
Imports MemoryDownloadTools
Imports MenuData
Imports UiHelpers

Namespace CalibrationTransfer
    ''' <summary>
    ''' Keeps no fields of its own: the ECU link (ServerNodes(0).ECTCommObj), the offline switch and
    ''' the enable settings all come from DeviceSetupModule, so methods change their behaviour
    ''' between online and offline use without any parameter saying so.
    ''' </summary>
    Friend Module CalibrationTransferModule

        ''' <summary>
        ''' Loads the device macro into a fresh DataSet and hands everything to
        ''' ReadSingleDeviceCalibration, returning its code, or 10200 when the macro cannot be read.
        ''' verify_only becomes the flag that turns the read into a hash comparison with no file
        ''' written. calibration_index is 1-based into the downloadable rows of download_cat.
        ''' </summary>
        Public Function DownloadCalibration(
          ByVal device_description As String,
          ByVal verify_only As Boolean,
          ByVal calibration_number As Integer,
          ByVal download_cat As SoftwareCategory,
          ByVal calibration_index As Integer,
          ByVal calibration_type_id As String,
          ByVal calibration_file_name As String,
          ByVal device_id As String,
          ByVal progress_calibration As ProgressBar,
          ByVal default_folder As String,
          ByVal custom_cal_type_extension As String) As Integer

            ' 0: tutto OK
            ' 10007: nessuna calibrazione scaricabile
            ' 10200: errore comunicazione
            ' 10401: errore recupero indirizzo di calibrazione
            ' 10402: errore recupero lunghezza calibrazione
            ' 10403: errore recupero area learn
            ' 10404: errore stato flash
            ' 10405: errore lettura calibrazione
            ' 10410: errore salvataggio file
            ' 10411: errore calcolo checksum

            Dim calibration_dataset_H As New DataSet
            Dim signatureExists As Boolean = False
            Dim signatureIsOk As Boolean = False
            Dim signatureValue As String = ""
            Dim calibration_flag As Boolean = False
            Dim isPasswordProtected As Boolean = False
            Dim isLocked As Boolean
            Dim working_path As String = ""

            ' The macro is looked up with the ID after CleanMultiDeviceSuffix, while the raw
            ' device_id goes on unchanged to the read and to the file saves.
            If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice,
                calibration_dataset_H, ECTDeviceFunctions.CleanMultiDeviceSuffix(device_id), isLocked, signatureExists, signatureIsOk,
                signatureValue, False, calibration_flag, isPasswordProtected, False, True) Then
                ' working_path is still empty here; OpenDeviceDatabase fills the ECU key inside
                ' ReadSingleDeviceCalibration, and since that parameter is ByVal the value does
                ' not come back.
                DownloadCalibration = ReadSingleDeviceCalibration(device_id, calibration_dataset_H, working_path, calibration_flag, verify_only, calibration_number, download_cat, calibration_index, calibration_type_id, calibration_file_name, progress_calibration, default_folder, custom_cal_type_extension)
            Else
                DownloadCalibration = 10200
            End If
            ' Disposed only after the whole read and save, because ReadSingleDeviceCalibration
            ' reads the MemoryMap and CalibrationTypes tables of this DataSet throughout.
            calibration_dataset_H.Dispose()
        End Function


        ''' <summary>
        ''' Runs the read in a fixed order where each step needs the one before: ECU key and tables,
        ''' downloadable rows, static table, first and current start addresses, length, euro learn
        ''' area, flash state, then the download. A failing step returns its code at once and
        ''' nothing is written. devicefolder is overwritten by OpenDeviceDatabase and is then the
        ''' ECU key for every later call.
        ''' </summary>
        Private Function ReadSingleDeviceCalibration(ByVal device_id As String,
                                                     ByVal dataset As DataSet,
                                                     ByVal devicefolder As String,
                                                     ByVal calibration_flag As Boolean,
                                                     ByVal ECU_need_boot_macro_enabled_for_write_operation As Boolean,
                                                     ByVal calibration_number As Integer,
                                                     ByVal software_category As SoftwareCategory,
                                                     ByVal calibration_index As Integer,
                                                     ByVal calibration_type_id As String,
                                                     ByVal calibration_file_name As String,
                                                     ByVal progress_calibration As ProgressBar,
                                                     ByVal default_folder As String,
                                                     ByVal custom_cal_type_extension As String) As Integer

            Dim allineamento As Integer
            ' Stays 0; every failure returns its own code directly, so reaching the end of the
            ' method means success.
            Dim operation_result As Integer = 0
            Dim MapSwitchFieldContent As String = ""
            Dim ECU_version As Short = 0
            Dim DescriptorMapContent As String = ""

            ' Must run first: it fills devicefolder with the ECU key and the DataSet with the
            ' MemoryMap table read on the next line.
            OpenDeviceDatabase(device_id, dataset, calibration_flag, devicefolder, MapSwitchFieldContent, ECU_version, DescriptorMapContent)

            Dim ECU_DataTable As DataTable = dataset.Tables("MemoryMap")
            Dim ECU_DataRows() As DataRow = Nothing

            ' ECU_DataRows is replaced by the downloadable rows of the category. Later lookups use
            ' calibration_index - 1 into this array, so calibration_index must lie between 1 and
            ' its length.
            If Not GetDownloadableCalibrationRows(ECU_DataTable, software_category, custom_cal_type_extension, ECU_DataRows) Then
                Return 10007
            End If

            ' Worked out from the category and custom extension before any ECU traffic; it seeds
            ' the save dialog or, offline, completes the output path.
            Dim default_calibration_extension As String = ZenbeDor.GetDefaultCalibrationExtensionBasedOnCategoryandExtraCustomExtension(software_category, custom_cal_type_extension)

            ' A static table start that cannot be read counts as a communication error, 10200, the
            ' same code as a failed macro read.
            If Not CheckStaticTableStart(devicefolder) Then
                Return 10200
            End If

            Dim address_type_indirizzo_mappa_inizio As New AddressS ' indirizzo di partenza delle mappe di calibrazione

            ' The first calibration's address always comes from row 0, whatever calibration_index
            ' is, and serves as the reference point for the euro learn area shift.
            If Not GetFirstCalibrationAddress(devicefolder, ECU_DataTable, ECU_DataRows, address_type_indirizzo_mappa_inizio) Then
                Return 10401
            End If

            Dim address_type_mappa_EURO As New AddressS ' area mappa euro
            Dim euro_condition As Boolean = False
            ' Also uses row 0; afterwards euro_condition tells whether the euro learn-area path
            ' applies and address_type_mappa_EURO holds that area's address.
            CheckEuroCondition(devicefolder, DescriptorMapContent, ECU_DataRows, address_type_mappa_EURO, euro_condition)

            Dim device_binary_format As Boolean

            ' Without a Binary_Format column the file is saved in the non-binary format; otherwise
            ' the selected row decides.
            If ECU_DataTable.Columns.Contains("Binary_Format") Then
                device_binary_format = CBool(ECU_DataRows(calibration_index - 1)("Binary_Format"))
            Else
                device_binary_format = False
            End If

            ' Set from the selected row by GetCalibrationStartAddress. A table without an
            ' XA_AMMStartAddress column does not get this far, because GetFirstCalibrationAddress
            ' already returned False for that case.
            Dim address_type_indirizzo As AddressS = Nothing

            'read the tables addresses from the ECU
            If Not GetCalibrationStartAddress(calibration_index, devicefolder, ECU_DataTable, ECU_DataRows, address_type_indirizzo) Then
                Return 10401
            End If

            ' Byte count of the selected calibration, filled by GetCalibrationLength; it becomes
            ' the length of the downloaded buffer.
            Dim length_elemento_calibrazione_corrente As Integer = 0

            'read the tables length from the ECU, if necessary
            If Not GetCalibrationLength(calibration_index, devicefolder, ECU_DataRows, length_elemento_calibrazione_corrente) Then
                Return 10402
            End If

            'read the max download buffer from ECU, if necessary
            Dim esl_max_download_buffer As Integer = GetMaxDownloadBuffer(calibration_index, ECU_DataTable, ECU_DataRows)

            ' Starts as a fresh address; CalculateEuroMapLearnArea sets or initializes it only
            ' when euro_condition is True.
            Dim address_type_EUROMAP_LEARN_AREA As New AddressS
            If Not CalculateEuroMapLearnArea(devicefolder, address_type_indirizzo_mappa_inizio, address_type_mappa_EURO, euro_condition, address_type_indirizzo, address_type_EUROMAP_LEARN_AREA) Then
                Return 10403
            End If

            ' The 1-based calibration index doubles as the map group used by the signature check
            ' and the map opening in CheckFlashStatus.
            Dim custom_group_index As Integer = calibration_index
            Dim flash_status_from_EEPROM_flag As Boolean = False

            ' A map that fails to open and, under the euro condition, a flash signature that does
            ' not verify both end with 10404; the test on the returned flag below gives the same
            ' code.
            If Not CheckFlashStatus(ECU_need_boot_macro_enabled_for_write_operation, devicefolder, MapSwitchFieldContent, euro_condition, address_type_EUROMAP_LEARN_AREA, custom_group_index, flash_status_from_EEPROM_flag) Then
                Return 10404
            End If

            If euro_condition And Not flash_status_from_EEPROM_flag Then
                Return 10404
            End If

            ' Starts empty; DownloadCalibrationBuffer replaces it with the bytes read. From then
            ' on the same array is edited in place by the name stamp, both learn merges and the
            ' checksum update.
            Dim devicefile_array_buffer As Byte() = {}

            If Not DownloadCalibrationBuffer(ECU_need_boot_macro_enabled_for_write_operation, devicefolder, ECU_version, address_type_indirizzo, length_elemento_calibrazione_corrente, esl_max_download_buffer, progress_calibration, devicefile_array_buffer) Then
                Return 10405
            End If

            ' The hash is taken here, on the bytes exactly as read and before any name, learn or
            ' checksum change. Both the verify comparison and the optional .MD5 file use this
            ' value.
            Dim ReadableCalibrationMD5Temporary As String = CalculateMd5(devicefile_array_buffer)

            ' Verify mode writes no file. Online it compares the hash with a reference file the
            ' user picks, offline it does nothing more, and in both cases the method returns 0.
            If ECU_need_boot_macro_enabled_for_write_operation Then

                If Not DeviceSetupModule.IsOfflineMode Then
                    CompareWithMd5ReferenceFile(ReadableCalibrationMD5Temporary)
                End If

            Else

                ' Only a warning: when the ECU's current descriptor does not match the requested
                ' type, a message is shown online, but the download goes on.
                If calibration_type_id <> "" Then
                    CheckDescriptorCalibration(dataset, devicefolder, software_category, CShort(calibration_index), calibration_type_id)
                End If

                Dim BreakPoint_address_type_intero As New OggettoDescrittoreClass
                Dim data_address_type_intero_OggettoDescrittoreClass As New OggettoDescrittoreClass
                Dim data_in_byte_size As Integer = 0
                Dim golden_boot_found_from_breakpoints As Boolean = False
                ' With an empty calibration_type_id, the descriptors stay as created here,
                ' data_in_byte_size becomes 1024, and the found flag stays False, which turns off
                ' the name stamp.
                LoadCalibrationDescriptors(calibration_type_id, dataset, BreakPoint_address_type_intero, data_address_type_intero_OggettoDescrittoreClass, data_in_byte_size, golden_boot_found_from_breakpoints)

                ' Reads the software name from the ECU at the calibration start plus the
                ' breakpoint descriptor offset. Learn calibrations and a zero-length descriptor
                ' give only padding.
                Dim calibration_type_name As String = GetCalibrationTableName(software_category, devicefolder, address_type_indirizzo, BreakPoint_address_type_intero)

                Dim default_extension As String = default_calibration_extension

                ' Returns a full path, or an empty string when the user cancels or declines to
                ' overwrite. An empty name skips every save and follow-up below.
                Dim devicefile_array_buffer_CheckSum_file_name As String = AskCalibrationFileName(software_category, calibration_type_name, default_extension, data_in_byte_size, default_folder)

                ' Offline, a file name given by the caller replaces the path that was built from
                ' default_folder, the suggested name and the default extension.
                If DeviceSetupModule.IsOfflineMode AndAlso calibration_file_name <> "" Then
                    devicefile_array_buffer_CheckSum_file_name = calibration_file_name
                End If

                Dim CheckSumInsertedFlag As Boolean = False

                ' se l'utente non ha annullato scrivo il file binario
                If devicefile_array_buffer_CheckSum_file_name <> "" Then
                    Dim operationcancelled As Boolean

                    operationcancelled = False
                    Dim last_address As New AddressS
                    ' The last byte address decides the S-record width. Example: a start of &HF000
                    ' with 4096 bytes gives &HFFFF, which is below 2^16, so S19 remains allowed;
                    ' with 4097 bytes the last address is &H10000 and S28 becomes the minimum. An
                    ' empty buffer uses the start address itself.
                    last_address.SetAddress(CULng(address_type_indirizzo.ReadOnlyAddressValue + CULng(Math.Max(devicefile_array_buffer.Length - 1, 0))))
                    ' allineamento is filled only for .S19, .S28 and .S37 names. For any other
                    ' extension it keeps its initial 0, so the saves receive 2.
                    GetSRecordAddressSpace(last_address, devicefile_array_buffer_CheckSum_file_name, allineamento, operationcancelled)

                    ' Cancelling the address-space dialog clears the name, so the learn merges,
                    ' checksum update, notes, saved extension and .MD5 file are all skipped, and
                    ' the method still returns 0.
                    If operationcancelled Then
                        devicefile_array_buffer_CheckSum_file_name = ""
                        GoTo SkipSave
                    End If

                    ' The name stamp goes into the buffer before the first save, so the file
                    ' written next already carries it.
                    CheckSumInsertedFlag = UpdateNameAndDateInBuffer(CInt(software_category), devicefile_array_buffer, BreakPoint_address_type_intero, data_in_byte_size, golden_boot_found_from_breakpoints, devicefile_array_buffer_CheckSum_file_name)

                    Dim textToInsert As String = ""

                    ' First save of the buffer. The custom extension is passed with a leading dot
                    ' and in upper case, and textToInsert receives the error text shown on
                    ' failure.
                    If CalibrationModule.SalvaBuffer(address_type_indirizzo.ReadOnlyAddressValue, devicefile_array_buffer_CheckSum_file_name, devicefile_array_buffer,
                                   allineamento + 2, device_binary_format, device_id, calibration_type_id, FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(custom_cal_type_extension), textToInsert) = False Then

                        If Not DeviceSetupModule.IsOfflineMode Then
                            Dim strMsg() As String
                            strMsg = {textToInsert}
                            ' Only online is the save error shown; offline the failure is reported
                            ' through the return code 10410 alone.
                            Call AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 225, strMsg)
                        End If

                        devicefile_array_buffer_CheckSum_file_name = ""
                        Return 10410

                    End If

' Reached both after a normal save and after a cancelled address-space dialog; the two cases
' differ only in whether the file name is still set.
SkipSave:

                Else
                    Application.DoEvents()

                End If

                ' Only main calibrations get the learn merges and the checksum update; other
                ' categories go straight to notes and the saved extension. The order matters: both
                ' merges change the shared buffer and save it, and the checksum comes last so that
                ' it covers the merged values.
                If software_category = SoftwareCategory.Main Then

                    If devicefile_array_buffer_CheckSum_file_name <> "" Then

                        ' The merges return 0 when they have nothing to do or when offline. A
                        ' non-zero result from any of the three steps is 10200, 10410 or 10411,
                        ' and it is returned as is.
                        Dim fuel_learn_result As Integer = WriteFuelLearnMap(calibration_number, calibration_index, calibration_type_id, device_id, devicefolder, ECU_version, ECU_DataTable, ECU_DataRows, device_binary_format, address_type_indirizzo, devicefile_array_buffer, devicefile_array_buffer_CheckSum_file_name, allineamento, CheckSumInsertedFlag)
                        If fuel_learn_result <> 0 Then
                            Return fuel_learn_result
                        End If

                        Dim boost_learn_result As Integer = WriteBoostLearnMap(calibration_index, calibration_type_id, device_id, devicefolder, ECU_DataRows, device_binary_format, address_type_indirizzo, devicefile_array_buffer, devicefile_array_buffer_CheckSum_file_name, allineamento)
                        If boost_learn_result <> 0 Then
                            Return boost_learn_result
                        End If

                        ' UpdateChecksum clears the name through its ByRef parameter only on the
                        ' paths where it also returns a non-zero code, so the code below runs with
                        ' the name still set.
                        Dim checksum_result As Integer = UpdateChecksum(calibration_type_id, device_id, devicefolder, device_binary_format, address_type_indirizzo, devicefile_array_buffer, data_address_type_intero_OggettoDescrittoreClass, allineamento, devicefile_array_buffer_CheckSum_file_name)
                        If checksum_result <> 0 Then
                            Return checksum_result
                        End If

                        If devicefile_array_buffer_CheckSum_file_name <> "" Then

                            ' After a successful save, the notes file is opened and the chosen
                            ' extension is stored under DefaultEXT plus the category number.
                            ' AskCalibrationFileName reads that setting back as its next default.
                            DeviceGridUtilities.OpenRtfNotesFile(devicefile_array_buffer_CheckSum_file_name)

                            DeviceSetupModule.DevicesXml.Salva_Settaggi(
                            DeviceSetupModule.RemoteDevice,
                            DeviceSetupModule.AlterDevice,
                            Constants.DeviceHelpers.SettingsSection,
                            "MemoryInterface",
                            "DefaultEXT" & CStr(CByte(software_category)).Trim,
                            Path.GetExtension(devicefile_array_buffer_CheckSum_file_name),
                            False,
                            False)

                        End If

                    End If

                ElseIf devicefile_array_buffer_CheckSum_file_name <> "" Then

                    ' Non-main categories get the same notes and saved-extension handling, without
                    ' learn merges or checksum update.
                    DeviceGridUtilities.OpenRtfNotesFile(devicefile_array_buffer_CheckSum_file_name)

                    DeviceSetupModule.DevicesXml.Salva_Settaggi(
                    DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    Constants.DeviceHelpers.SettingsSection,
                    "MemoryInterface",
                    "DefaultEXT" & CStr(CByte(software_category)).Trim,
                    Path.GetExtension(devicefile_array_buffer_CheckSum_file_name),
                    False,
                    False)

                End If

                ' Writes the hash of the raw download next to the file, for example CAL1.TAB.MD5
                ' beside CAL1.TAB, with no line break, so CompareWithMd5ReferenceFile can match it
                ' exactly later. Because the hash was taken before the name stamp and the merges,
                ' it can differ from a hash of the saved file's contents.
                If devicefile_array_buffer_CheckSum_file_name <> "" And DeviceSetupModule.CalculateMd5Enabled = 1 Then
                    IO.File.WriteAllText(devicefile_array_buffer_CheckSum_file_name & ".MD5", ReadableCalibrationMD5Temporary)
                End If

            End If

            Return operation_result

        End Function

        ''' <summary>
        ''' Writes the file name into the header area described by the breakpoint descriptor passed
        ''' as the third argument, at its start offset and with its byte length. Returns True only
        ''' when the stamp was applied: online, descriptor found, NameAndDateChangeEnabled = 1,
        ''' category other than Learn, positive size and, if confirmation is on, a Yes from the
        ''' user.
        ''' </summary>
        Private Function UpdateNameAndDateInBuffer(
            ByVal category As Integer,
            ByVal devicefile_array_buffer As Byte(),
            ByVal data_address_type_intero_OggettoDescrittoreClass As OggettoDescrittoreClass,
            ByVal data_in_byte_size As Integer,
            ByVal descriptor_found As Boolean,
            ByVal devicefile_name As String
            ) As Boolean

            Dim update_flag As Boolean = False

            If DeviceSetupModule.IsOfflineMode Then
                Return update_flag
            End If

            ' And evaluates every part, and all four must hold. data_in_byte_size is the
            ' breakpoint descriptor length, so a descriptor without a name field turns the stamp
            ' off.
            If descriptor_found And DeviceSetupModule.NameAndDateChangeEnabled = 1 And category <> SoftwareCategory.Learn And data_in_byte_size > 0 Then

                update_flag = True

                ' The question defaults to No, so pressing Enter leaves the buffer unchanged and
                ' makes the method return False.
                If DeviceSetupModule.NameAndDateChangeConfirmation = 1 And Not DeviceSetupModule.IsOfflineMode Then

                    Dim command_input_string() As String = {vbNewLine & FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(devicefile_name)}

                    update_flag = AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 91, command_input_string) = MsgBoxResult.Yes

                End If

                If update_flag Then
                    Dim documentoDescriptorFile As String = ""
                    Dim bDescriptorBuffer As String = ""
                    Dim sAlignment As String = ""
                    ' Only the base file name, without folder or extension, is passed, together
                    ' with the descriptor's byte length and start offset; the buffer array is
                    ' changed in place.
                    ECTCalibrationMethods.AggiornaIntestazioneBufferTabella(FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(devicefile_name), data_address_type_intero_OggettoDescrittoreClass.lunghezza_in_bytes.QByte, data_address_type_intero_OggettoDescrittoreClass.byte_inizio.QByte, devicefile_array_buffer, documentoDescriptorFile, bDescriptorBuffer, sAlignment)
                End If

            Else
                update_flag = False
            End If

            Return update_flag

        End Function

#Region " buffer functions"

        ''' <summary>
        ''' Chooses the S-record address width for the save. PrmSValue receives 0, 1 or 2, and
        ''' cancel_current_operation is True only when the online dialog was cancelled. For
        ''' extensions other than .S19, .S28 and .S37, PrmSValue is left untouched.
        ''' </summary>
        Private Sub GetSRecordAddressSpace(ByVal ECU_address_space As AddressS,
                                           ByVal devicefile_as_string As String,
                                           ByRef PrmSValue As Integer,
                                           ByRef cancel_current_operation As Boolean)
            ' return values for cancel_current_operation flag
            ' false: normal input mode
            ' true: current call is cancel

            Application.DoEvents()

            Dim aValue As Integer
            Dim cValue As Integer = 0 ' address space as byte quantity

            aValue = -1

            ' aValue is the format the file extension asks for, and cValue is the smallest format
            ' the given address allows: 0 for S19, 1 for S28, 2 for S37. Callers add 2, which
            ' gives 2, 3 or 4, the address width in bytes of S1, S2 and S3 records.
            Select Case UCase("." & FileModule.GetExtension(devicefile_as_string))
                Case ".S19"
                    aValue = 0
                Case ".S28"
                    aValue = 1
                Case ".S37"
                    aValue = 2

            End Select

            ' Reset before any branch, so a caller sees False unless the dialog reports a cancel.
            cancel_current_operation = False

            If aValue >= 0 Then

                ' Example: an address of &H20000 (131072) is at least 2^16, so cValue becomes 1
                ' and a .S19 choice is raised to S28. An address of at least 2^24 raises it to S37.
                If ECU_address_space.ReadOnlyAddressValue >= 2 ^ 16 Then
                    cValue = 1
                End If

                If ECU_address_space.ReadOnlyAddressValue >= 2 ^ 24 Then
                    cValue = 2
                End If

                ' A requested format narrower than the address needs is raised, and a wider one is
                ' kept; for example, .S37 with an address below 2^16 stays at 2.
                If aValue < cValue Then
                    aValue = cValue
                End If

                ' Offline, the minimum width is used and the extension's own choice is ignored, so
                ' an .S37 name with a small address still gets 0.
                If DeviceSetupModule.IsOfflineMode Then
                    PrmSValue = cValue
                Else
                    ' Online, CustomAddressSpace receives both the requested and the minimum value
                    ' and returns the user's choice, or sets the cancel flag.
                    PrmSValue = CalibrationModule.CustomAddressSpace(MenuItems.MainMenuData, DeviceSetupModule.LanguageCode, aValue, cValue, cancel_current_operation)
                    Application.DoEvents()
                End If

            End If

        End Sub
#End Region

#Region "one map block management for fast write fast read (up to 128kb one single file block)"

        ''' <summary>
        ''' Recomputes the checksum of the shared buffer with the algorithm in the descriptor's
        ''' SubType, starting at its byte offset, and compares the result with the bytes already
        ''' stored there. It rewrites the field and saves the file only when they differ and,
        ''' online, the user agrees. Returns 0 when nothing is needed or after a good save, 10410
        ''' when the save fails and 10411 when the calculation fails; both failures clear
        ''' Cal_file_name.
        ''' </summary>
        Private Function UpdateChecksum(
          ByVal calibration_type_id As String,
          ByVal device_id As String,
          ByVal ecu As String,
          ByVal device_binary_format As Boolean,
          ByVal address_type_indirizzo As AddressS,
          ByVal devicefile_as_byte() As Byte,
          ByVal data_address_type_intero_OggettoDescrittoreClass As OggettoDescrittoreClass,
          ByVal allignamento As Integer,
          ByRef Cal_file_name As String) As Integer

            Dim start_calibration_cell As Integer

            ' No checksum descriptor, or one of zero length, means there is no checksum field, and
            ' the file stays as already saved.
            If data_address_type_intero_OggettoDescrittoreClass Is Nothing Then
                Return 0
            End If

            If data_address_type_intero_OggettoDescrittoreClass.lunghezza_in_bytes.QByte = 0 Then
                Return 0
            End If

            Dim checkSumBASE() As Byte = {}

            ' start_calibration_cell comes back from the calculation and is used only to report
            ' where it failed.
            If New CheckSum().CalculateCheckSum(CType(data_address_type_intero_OggettoDescrittoreClass.SubType, CheckSum.SolteViaSumTypeId), devicefile_as_byte, data_address_type_intero_OggettoDescrittoreClass.byte_inizio.QByte, checkSumBASE, start_calibration_cell) Then

                Dim VariableFromFileValue As Integer = 0
                ' The compared values are built only for 2-byte checksums, low byte first. For any
                ' other length both stay 0, compare equal, and nothing is rewritten.
                If checkSumBASE.Length = 2 Then
                    VariableFromFileValue = checkSumBASE(0) + checkSumBASE(1) * 256
                End If

                ' The computed bytes are put into the device's byte order for writing;
                ' VariableFromFileValue was taken before this swap.
                If Not DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(ecu).LSBMSB Then
                    Array.Reverse(checkSumBASE)
                End If

                Dim devicefile_as_byte_checkSumBASE(UBound(checkSumBASE)) As Byte

                ' dal file di taratura estraggo i byte del CHECKSUM
                ECTCalibrationMethods.LeggiCheckSumBufferTabella(devicefile_as_byte, devicefile_as_byte_checkSumBASE, data_address_type_intero_OggettoDescrittoreClass.lunghezza_in_bytes.QByte, data_address_type_intero_OggettoDescrittoreClass.byte_inizio.QByte)

                ' The stored bytes are swapped back the same way, so both values compare in the
                ' calculator's order. Example: computed {&H34,&H12} gives &H1234. On a device
                ' without LSBMSB it is written as {&H12,&H34}, and stored bytes {&H12,&H34}
                ' reverse to {&H34,&H12}, also &H1234, so no rewrite is needed.
                If Not DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(ecu).LSBMSB Then
                    Array.Reverse(devicefile_as_byte_checkSumBASE)
                End If

                Dim VariableFromBinFileValue As Integer = 0
                If devicefile_as_byte_checkSumBASE.Length = 2 Then
                    VariableFromBinFileValue = devicefile_as_byte_checkSumBASE(0) + devicefile_as_byte_checkSumBASE(1) * 256
                End If

                ' Offline, a difference is accepted without asking. Online the question defaults
                ' to No, and a No keeps the buffer and the file unchanged while still returning 0.
                Dim msgBoxRegister As Boolean = VariableFromFileValue <> VariableFromBinFileValue
                If msgBoxRegister AndAlso Not DeviceSetupModule.IsOfflineMode Then
                    Dim command_input_string() As String = {vbNewLine & FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(Cal_file_name)}
                    msgBoxRegister = AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 92, command_input_string) = MsgBoxResult.Yes
                End If

                If Not msgBoxRegister Then
                    Return 0
                End If

                ' The computed bytes, already in device order, overwrite the checksum field in the
                ' shared buffer before the second save.
                ECTCalibrationMethods.AggiornaCheckSumBufferTabella(devicefile_as_byte, checkSumBASE, data_address_type_intero_OggettoDescrittoreClass.lunghezza_in_bytes.QByte, data_address_type_intero_OggettoDescrittoreClass.byte_inizio.QByte)

                Dim documentoDescriptorFile As String = ""
                ' Saves the whole buffer again over the same file with the same start address and
                ' alignment; documentoDescriptorFile receives the error text for the message.
                If CalibrationModule.SalvaBuffer(address_type_indirizzo.ReadOnlyAddressValue, Cal_file_name, devicefile_as_byte, allignamento + 2, device_binary_format, device_id, calibration_type_id, "", documentoDescriptorFile) = False Then

                    ' nel caso di mancato salvataggio libero lo stato allocazione variabili
                    If Not DeviceSetupModule.IsOfflineMode Then

                        Dim strMsg() As String
                        strMsg = {documentoDescriptorFile}
                        Call AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 225, strMsg)

                    End If

                    Cal_file_name = ""
                    Return 10410

                End If
                Return 0
            Else
                ' When the calculation fails, the cell reported by the calculator is shown online;
                ' in both modes the name is cleared and 10411 returned.
                If Not DeviceSetupModule.IsOfflineMode Then
                    Dim strMsg() As String = {CStr(start_calibration_cell)}
                    Call AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.Critical, 95, strMsg)
                End If

                Cal_file_name = ""
                Return 10411

            End If

        End Function

        ''' <summary>
        ''' Adds the ECU's boost learn corrections to the boost map in the buffer and saves the file
        ''' again. This happens when the selected row has both breakpoint counts and both boost
        ''' address fields, LearnEnabled = 1 and the user agrees. Returns 0 when skipped, when
        ''' offline or after a good merge, and otherwise the code from MergeBoostLearnMap.
        ''' PrmNCurrentDevice is the 1-based calibration index, backupcal the file name, and BkpSize
        ''' the S-record value before the +2.
        ''' </summary>
        Private Function WriteBoostLearnMap(
            ByVal PrmNCurrentDevice As Integer,
            ByVal calibration_type_id As String,
            ByVal device_id As String,
            ByVal ecu As String,
            ByVal PrmDataTableRows() As DataRow,
            ByVal device_binary_format As Boolean,
            ByVal PrmObjDisassembler As AddressS,
            ByRef PrmDevice_file_array_buffer() As Byte,
            ByVal backupcal As String,
            ByVal BkpSize As Integer) As Integer

            Dim indirizzo_mappa_X_boost As ULong
            Dim indirizzo_mappa_Y_boost As ULong
            Dim boost_address_from_db As ULong

            If DeviceSetupModule.IsOfflineMode Then
                Return 0
            End If

            ' All four conditions must hold: positive X and Y boost breakpoint counts and
            ' non-empty start-address and map-offset fields in the selected row.
            If CInt(PrmDataTableRows(PrmNCurrentDevice - 1).Item("NumBrkXBoost")) > 0 And CInt(PrmDataTableRows(PrmNCurrentDevice - 1).Item("NumBrkYBoost")) > 0 And
                CStr(PrmDataTableRows(PrmNCurrentDevice - 1).Item("XA_StartBoostAddress")) <> "" And CStr(PrmDataTableRows(PrmNCurrentDevice - 1).Item("XAV_OffsetBoostMapValue")) <> "" Then

                If DeviceSetupModule.LearnEnabled = 1 Then

                    Dim NumBrkXBoost, NumBrkYBoost As Integer
                    Dim breakpointAddress As ULong

                    ' The question comes before any ECU read, and Ok is accepted as well as Yes.
                    Dim ChiediConsenso As MsgBoxResult = AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.YesNo, 90, Nothing)
                    Application.DoEvents()

                    If ChiediConsenso = MsgBoxResult.Yes Or ChiediConsenso = MsgBoxResult.Ok Then

                        NumBrkXBoost = CInt(Val(PrmDataTableRows(PrmNCurrentDevice - 1).Item("NumBrkXBoost")))
                        NumBrkYBoost = CInt(Val(PrmDataTableRows(PrmNCurrentDevice - 1).Item("NumBrkYBoost")))

                        Dim field_name As String = "XA_StartBoostAddress"
                        Dim static_table_position As String = ""
                        Dim merge_result As Integer

                        ' The start-address field is resolved to a position in the static table,
                        ' and the value the ECU holds at that position becomes the boost learn
                        ' address.
                        DeviceSetupModule.ServerNodes(0).ECTCommObj.GetOffLineAddressFromDbAndField(PrmDataTableRows(PrmNCurrentDevice - 1), field_name, static_table_position, boost_address_from_db, -1)

                        DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_get_valore_da_posizione_tab_statica(True, ecu, static_table_position, indirizzo_mappa_X_boost)

                        ' Moves past NumBrkXBoost + NumBrkYBoost bytes; with 8 and 8 breakpoints
                        ' the address moves on by 16.
                        indirizzo_mappa_X_boost = CULng(indirizzo_mappa_X_boost + NumBrkXBoost + NumBrkYBoost)

                        'get the Y boost map address
                        field_name = "XAV_OffsetBoostMapValue"
                        ' The map-offset field gives an offset from the calibration start.
                        ' MergeBoostLearnMap uses it both as an ECU address offset and as a buffer
                        ' index.
                        DeviceSetupModule.ServerNodes(0).ECTCommObj.ValoreSToAssoluto(MainFormHelper.IsOnlineMode, ecu, PrmDataTableRows(PrmNCurrentDevice - 1), field_name, indirizzo_mappa_Y_boost)

                        breakpointAddress = PrmObjDisassembler.ReadOnlyAddressValue

                        ' breakpointAddress is the calibration start, the same address at which
                        ' the buffer begins, so the offset lines up with buffer positions.
                        merge_result = MergeBoostLearnMap(backupcal, device_binary_format, BkpSize + 2, PrmObjDisassembler.ReadOnlyAddressValue, ecu, device_id, calibration_type_id, indirizzo_mappa_X_boost, NumBrkXBoost, NumBrkYBoost, breakpointAddress, indirizzo_mappa_Y_boost, PrmDevice_file_array_buffer)

                        If merge_result <> 0 Then
                            Return merge_result
                        End If

                    End If

                End If

            End If

            Return 0

        End Function

        ''' <summary>
        ''' Scales the injection-time maps in the buffer by the ECU's fuel learn values and saves
        ''' the file again. It runs only online, with a calibration type ID, LearnEnabled = 1, a
        ''' main calibration linked to a learn table, and a Yes or Ok from the user. It collects map
        ''' offsets and active flags, switches to a single 3D map when the ECU reports map type 2,
        ''' clamps value sizes to 1 or 2 bytes, and passes everything to MergeFuelLearnMap.
        ''' </summary>
        Private Function WriteFuelLearnMap(
            ByVal PrmValnCalibrazione As Integer,
            ByVal PrmNCurrentDevice As Integer,
            ByVal calibration_type_id As String,
            ByVal device_id As String,
            ByVal ecu As String,
            ByVal ECU_version As Short,
            ByVal PrmDataTable As DataTable,
            ByVal PrmDataTableRows() As DataRow,
            ByVal device_binary_format As Boolean,
            ByVal PrmObjDisassembler As AddressS,
            ByRef PrmDevice_file_array_buffer() As Byte,
            ByVal backupcal As String,
            ByVal BkpSize As Integer,
            ByVal CheckSumInsertedFlag As Boolean) As Integer

            Dim tinj_temperature_info_available As ULong
            Dim TInjTemperatureMAPType As ULong
            Dim fuel_learn_value_size As Byte
            Dim tinj_value_size As Byte
            Dim indirizzo_mappa_LEARN_UINT64 As ULong
            Dim TInjTemperatureMAPAddress As ULong

            If DeviceSetupModule.IsOfflineMode Then
                Return 0
            End If

            Dim TinjMapActiveFlags(-1) As Integer
            Dim TinjMapOffsets(-1) As Integer

            If calibration_type_id <> "" AndAlso DeviceSetupModule.DevicesXml.AlmenoUnaCalibrazionePrincipaleHaUnCollegamentoaUnaTabellaDiLearnConIndirizzoConsistente(PrmValnCalibrazione) AndAlso DeviceSetupModule.LearnEnabled = 1 Then

                ReDim Preserve TinjMapOffsets(0)

                ' Fills the offsets and active flags. With a single map, or when the active-map
                ' byte is missing or zero, the flags hold just {1}, so only the first map is
                ' merged.
                Call ReadTinjMapOffsets(ecu, PrmObjDisassembler.ReadOnlyAddressValue, PrmDataTableRows(PrmNCurrentDevice - 1), TinjMapOffsets, TinjMapActiveFlags)

                Dim msgTinjNumBreakpointText As String
                msgTinjNumBreakpointText = ""

                ' The list of active maps is shown only when there is more than one flag. Example:
                ' flags {1,0,1} build " 1, 3," because Str adds a leading space; the trailing
                ' comma is cut, and the message reads "Tinj Map: 1, 3" on a new line. No active
                ' flag gives "No Tinj Map".
                If UBound(TinjMapActiveFlags) > 0 Then
                    'visualizziamo quali sono le tinjmap attive

                    For conteggio As Integer = 0 To UBound(TinjMapActiveFlags)
                        If TinjMapActiveFlags(conteggio) = 1 Then
                            msgTinjNumBreakpointText &= Str(conteggio + 1) & ","
                        End If
                    Next

                    If msgTinjNumBreakpointText = "" Then
                        msgTinjNumBreakpointText = vbNewLine & "No Tinj Map"
                    Else
                        ' rimuovo ultima virgola:
                        msgTinjNumBreakpointText = vbNewLine & "Tinj Map:" & Left(msgTinjNumBreakpointText, Len(msgTinjNumBreakpointText) - 1)
                    End If

                End If

                Dim textToInsert() As String = {msgTinjNumBreakpointText}

                Dim ChiediConsenso As MsgBoxResult = AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.YesNo, 24, textToInsert)

                Application.DoEvents()

                If ChiediConsenso = MsgBoxResult.Yes Or ChiediConsenso = MsgBoxResult.Ok Then

                    Dim field_name As String = "XAV_OffsetTypeMapValue"
                    ' The type-map field gives the ECU address of one byte whose value selects the
                    ' layout; only the value 2 changes the path below.
                    DeviceSetupModule.ServerNodes(0).ECTCommObj.ValoreSToAssoluto(MainFormHelper.IsOnlineMode, ecu, PrmDataTableRows(PrmNCurrentDevice - 1), field_name, tinj_temperature_info_available)

                    Dim TInjTemperatureMAPBuffer As Byte() = {}
                    Dim read_count As Integer = 0
                    Dim NumBrkT As Integer

                    DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(MainFormHelper.IsOnlineMode, ecu, tinj_temperature_info_available, 1, read_count, TInjTemperatureMAPType, TInjTemperatureMAPBuffer)
                    ' Defaults to one temperature breakpoint, so no breakpoint list is offered
                    ' unless the 3D case raises this count from the row.
                    NumBrkT = 1

                    ' For type 2, the earlier offsets and flags are replaced by the single 3D map
                    ' offset, and NumBrkT from the row, when that column exists, sets how many
                    ' breakpoint blocks the user can pick from.
                    If TInjTemperatureMAPType = 2 Then

                        field_name = "XAV_OffsetTInjMap3DValue"
                        If DeviceSetupModule.ServerNodes(0).ECTCommObj.ValoreSToAssoluto(MainFormHelper.IsOnlineMode, ecu, PrmDataTableRows(PrmNCurrentDevice - 1), field_name, TInjTemperatureMAPAddress) Then

                            ReDim TinjMapActiveFlags(0)
                            TinjMapActiveFlags(0) = 1
                            ReDim TinjMapOffsets(0)
                            TinjMapOffsets(0) = CInt(TInjTemperatureMAPAddress)

                            ' determina quante mappe leggere
                            If PrmDataTable.Columns.Contains("NumBrkT") Then
                                NumBrkT = CInt(Val(PrmDataTableRows(PrmNCurrentDevice - 1).Item("NumBrkT")))
                            End If

                        End If

                    End If

                    ' A missing column leaves 0, and 0 or any value above 2 falls back to 1 byte.
                    ' Example: a FuelLearnValueSize of 4 becomes 1.
                    If PrmDataTable.Columns.Contains("FuelLearnValueSize") Then
                        fuel_learn_value_size = CByte(Val(PrmDataTableRows(PrmNCurrentDevice - 1).Item("FuelLearnValueSize")))
                    End If
                    If fuel_learn_value_size < 1 Or fuel_learn_value_size > 2 Then
                        fuel_learn_value_size = 1
                    End If

                    If PrmDataTable.Columns.Contains("TInjValueSize") Then
                        tinj_value_size = CByte(Val(PrmDataTableRows(PrmNCurrentDevice - 1).Item("TInjValueSize")))
                    End If
                    If tinj_value_size < 1 Or tinj_value_size > 2 Then
                        tinj_value_size = 1
                    End If

                    ' The learn table start is resolved on the ECU; MergeFuelLearnMap adds
                    ' OffsetTInjLearn to it before reading.
                    Dim address_type_indirizzo_mappa_LEARN As New AddressS
                    DeviceSetupModule.ServerNodes(0).ECTCommObj.ValoreSToAssoluto(MainFormHelper.IsOnlineMode, ecu, PrmDataTableRows(PrmNCurrentDevice - 1), "XA_LearnStartAddress", indirizzo_mappa_LEARN_UINT64)
                    address_type_indirizzo_mappa_LEARN.SetAddress(indirizzo_mappa_LEARN_UINT64)

                    ' The alignment is BkpSize + 2, the same value as in the first save, so each
                    ' resave keeps the chosen S-record format.
                    Dim nValue As Integer = MergeFuelLearnMap(backupcal, device_binary_format, BkpSize + 2,
                                               ecu,
                                               device_id,
                                               calibration_type_id,
                                               PrmObjDisassembler.ReadOnlyAddressValue, address_type_indirizzo_mappa_LEARN.ReadOnlyAddressValue,
                                               CInt(Val(PrmDataTableRows(PrmNCurrentDevice - 1).Item("OffsetTInjLim"))),
                                               CInt(Val(PrmDataTableRows(PrmNCurrentDevice - 1).Item("OffsetTInjLearn"))),
                                               CInt(Val(PrmDataTableRows(PrmNCurrentDevice - 1).Item("NumBrkX"))),
                                               CInt(Val(PrmDataTableRows(PrmNCurrentDevice - 1).Item("NumBrkY"))),
                                               NumBrkT,
                                               TinjMapActiveFlags, TinjMapOffsets,
                                               fuel_learn_value_size, tinj_value_size, PrmDevice_file_array_buffer)

                    If nValue <> 0 Then
                        Return nValue
                    End If

                End If
            End If

            Return 0

        End Function

        ''' <summary>
        ''' Fills the breakpoint descriptor and the descriptor later used for the checksum for the
        ''' calibration type, and reports the breakpoint length as the name size. With an empty type
        ''' ID it sets only the defaults: 1024 bytes and NumBrkFound False.
        ''' </summary>
        Private Sub LoadCalibrationDescriptors(
            ByVal calibration_type_id As String,
            ByVal PrmDataset As DataSet,
            ByRef BreakPoint_address_type_intero As OggettoDescrittoreClass,
            ByRef data_address_type_intero_OggettoDescrittoreClass As OggettoDescrittoreClass,
            ByRef data_in_byte_size As Integer,
            ByRef NumBrkFound As Boolean)

            data_in_byte_size = 1024
            NumBrkFound = False
            If calibration_type_id <> "" Then

                Call DeviceGridUtilities.LoadCalibrationOffsets(PrmDataset, calibration_type_id, BreakPoint_address_type_intero)

                ' Taken from the breakpoint descriptor, so a zero length here later removes the
                ' name-length limit in AskCalibrationFileName and turns off the name stamp.
                data_in_byte_size = BreakPoint_address_type_intero.lunghezza_in_bytes.QByte

                Call DeviceGridUtilities.LoadCalibrationWithSubType(PrmDataset, calibration_type_id, data_address_type_intero_OggettoDescrittoreClass)

                ' Set whenever a type ID is given, whether or not the descriptors were found in
                ' the DataSet.
                NumBrkFound = True

            End If

        End Sub

#End Region


#Region "digest check"

        ''' <summary>
        ''' Returns the 32-character lower-case hex MD5 of the buffer, two digits per byte; for
        ''' example, &amp;H0A becomes "0a". The lower case matters because
        ''' CompareWithMd5ReferenceFile compares strings exactly.
        ''' </summary>
        Private Function CalculateMd5(ByVal DevFileArray() As Byte) As String

            ' Step 1, calculate MD5 hash from devicefile_array_buffer.
            Dim algoritmo_comparazione_MD5 = New MD5CryptoServiceProvider
            Dim data() As Byte = algoritmo_comparazione_MD5.ComputeHash(DevFileArray)

            ' Step 2, convert byte array to hex string.
            Dim sBuilder_comparatore_Hash_MD5 As New StringBuilder()
            For i As Integer = 0 To data.Length - 1
                sBuilder_comparatore_Hash_MD5.Append(data(i).ToString("X2"))
            Next

            Return sBuilder_comparatore_Hash_MD5.ToString.ToLower

        End Function

#End Region


#Region "Creazione file DocumentoDescriptor su disco"

        ''' <summary>
        ''' Builds the suggested file name from the software name the ECU holds at the calibration
        ''' start plus the breakpoint descriptor offset, keeping only the base part split off by
        ''' IsolaPartiNomeTabella. Learn calibrations and a zero-length descriptor give an empty
        ''' base. PrmDeviceSignature receives the ECU key from ReadSingleDeviceCalibration.
        ''' </summary>
        Private Function GetCalibrationTableName(ByVal PrmNCategoria As SoftwareCategory, ByVal PrmDeviceSignature As String, ByVal PrmObjDisassembler As AddressS, ByVal PrmObjDocumentoDescriptorBreakPoint As OggettoDescrittoreClass) As String

            Dim rValue As String

            If PrmNCategoria = SoftwareCategory.Learn Then

                rValue = ""

            Else

                If PrmObjDocumentoDescriptorBreakPoint.lunghezza_in_bytes.QByte > 0 Then

                    rValue = DeviceVerifier.ReadSoftwareName(PrmDeviceSignature, CULng(PrmObjDisassembler.ReadOnlyAddressValue + PrmObjDocumentoDescriptorBreakPoint.byte_inizio.QByte), PrmObjDocumentoDescriptorBreakPoint.lunghezza_in_bytes.QByte)

                    Dim table_base_name As String = ""
                    Dim tableProperty1 As String = ""
                    Dim tableProperty2 As String = ""
                    Call CalibrationModule.IsolaPartiNomeTabella(rValue, table_base_name, tableProperty1, tableProperty2)
                    rValue = table_base_name

                Else
                    rValue = ""
                End If

            End If

            ' Eight spaces are always appended. AskCalibrationFileName pads or cuts the name to
            ' the descriptor length and then trims it, or clears it, so they do not reach the file
            ' name.
            rValue &= "        "

            Return rValue

        End Function

#End Region

#Region "funzione md5 tool"

        ''' <summary>
        ''' Asks for an .MD5 reference file, starting in the folder saved under
        ''' MD5ReferenceFile/Directory, and remembers the chosen folder. It shows one message for a
        ''' match, another for a mismatch and a third when no file was chosen. The file text is
        ''' compared to the hash exactly, so a trailing line break or upper-case digits count as a
        ''' mismatch; .MD5 files written by ReadSingleDeviceCalibration have neither.
        ''' </summary>
        Private Sub CompareWithMd5ReferenceFile(ByVal PrmCurrentMD5Value As String)

            Dim MD5ReferenceFile(0) As String

            Dim CurrentDirectory As String = DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(
                DeviceSetupModule.RemoteDevice,
                DeviceSetupModule.AlterDevice,
                Constants.DeviceHelpers.SettingsSection,
                "MD5ReferenceFile",
                "Directory",
                False)

            If DialogModule.ApriFile(My.Forms.frmMDI, MD5ReferenceFile, MenuItems.GetOpenFileMenuItem("OPEN_COMPAREMD5_TITLE", "STANDARD_OPEN"), "", "MD5", CurrentDirectory, "", False) Then

                Dim FileNameWithoutExtension, FileExtension As String

                FileNameWithoutExtension = ""
                FileExtension = ""
                ' Split_FileName_Into_Parts overwrites CurrentDirectory with the chosen file's
                ' folder, which is then saved as the next starting folder.
                FileModule.Split_FileName_Into_Parts(MD5ReferenceFile(0), CurrentDirectory, FileNameWithoutExtension, FileExtension)

                DeviceSetupModule.DevicesXml.Salva_Settaggi(
                DeviceSetupModule.RemoteDevice,
                DeviceSetupModule.AlterDevice,
                Constants.DeviceHelpers.SettingsSection,
                "MD5ReferenceFile",
                "Directory",
                CurrentDirectory,
                False,
                False)

                Dim MD5ReferenceValue As String = IO.File.ReadAllText(MD5ReferenceFile(0))

                If PrmCurrentMD5Value <> MD5ReferenceValue Then

                    Call AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 187, Nothing)

                Else
                    Call AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 188, Nothing)

                End If

            Else
                Call AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 186, Nothing)

            End If

        End Sub

#End Region


#Region "caricamento parziale della calibrazione a blocchi"
        ''' <summary>
        ''' Passes the calibration address, length, maximum download buffer, ECU version, progress
        ''' bar and verify flag to DownloadMemory, which fills locValr. Its Boolean result is
        ''' returned unchanged and becomes 10405 on failure.
        ''' </summary>
        Private Function DownloadCalibrationBuffer(ByVal PrmReadCalibrationFlag As Boolean, ByVal ecu As String, ByVal ECU_version As Short, ByVal address_type_indirizzo As AddressS, ByVal length_elemento_calibrazione_corrente As Integer, ByVal PrmEslMaxDownloadBuffer As Integer, ByVal PrmProgressbar As ProgressBar, ByRef locValr() As Byte) As Boolean

            Dim download_result As Boolean
            Dim read_flag As Boolean = PrmReadCalibrationFlag

            If Not MemoryDownloadModule.DownloadMemory(ecu, address_type_indirizzo.ReadOnlyAddressValue, length_elemento_calibrazione_corrente, PrmEslMaxDownloadBuffer, ECU_version, PrmProgressbar, locValr, read_flag) Then
                download_result = False
            Else
                download_result = True
            End If

            Return download_result

        End Function

#End Region

#Region "caso particolare - scrittura nella ram per prima area ECU"

        ''' <summary>
        ''' Without the euro condition the flash status is simply accepted. With it, verify mode
        ''' accepts it directly; otherwise the signature at the euro learn area must verify for the
        ''' group. Once accepted, the group's map must open on the ECU, or a communication message
        ''' is shown and False returned. The return value equals the output flag except when the map
        ''' fails to open.
        ''' </summary>
        Private Function CheckFlashStatus(ByVal ECU_need_boot_macro_enabled_for_write_operation As Boolean, ByVal ecu As String, ByVal device_MapSwitchFieldContent As String, ByVal euro_condition As Boolean, ByVal address_type_EUROMAP_LEARN_AREA As AddressS, ByVal PrmCustomGroupindex As Integer, ByRef flash_status_from_EEPROM_flag As Boolean) As Boolean

            flash_status_from_EEPROM_flag = False
            If euro_condition Then

                If ECU_need_boot_macro_enabled_for_write_operation Then
                    flash_status_from_EEPROM_flag = True
                End If

                If Not flash_status_from_EEPROM_flag AndAlso DeviceVerifier.VerifyDeviceSignature(ecu, address_type_EUROMAP_LEARN_AREA.ReadOnlyAddressValue, CShort(PrmCustomGroupindex)) Then
                    flash_status_from_EEPROM_flag = True
                End If

                If flash_status_from_EEPROM_flag AndAlso Not DeviceSetupModule.ServerNodes(0).ECTCommObj.ApriMappa(ecu, device_MapSwitchFieldContent, PrmCustomGroupindex, MainFormHelper.IsOnlineMode) Then

                    If Not DeviceSetupModule.IsOfflineMode Then

                        DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(ecu, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, GallaNor.EvneZa.VoceDiDatabaseMenu(MenuItems.ContextMenuData, "CommunicationErrorMessages", "DETAILED_ERROR_ReadableCalibration", DeviceSetupModule.LanguageCode, Nothing), False)

                    End If
                    Return False

                End If

            Else
                flash_status_from_EEPROM_flag = True
            End If

            Return flash_status_from_EEPROM_flag

        End Function

        Private Function CalculateEuroMapLearnArea(ByVal ecu As String,
                                                   ByVal address_type_indirizzo_mappa_inizio As AddressS,
                                                   ByVal address_type_mappa_EURO As AddressS,
                                                   ByVal euro_condition As Boolean,
                                                   ByVal address_type_indirizzo As AddressS,
                                                   ByRef address_type_EUROMAP_LEARN_AREA As AddressS) As Boolean

            If euro_condition Then

                ' A euro condition with an invalid euro area address is reported with the
                ' first-calibration-address message and gives 10403.
                If Not address_type_mappa_EURO.IsOK Then

                    If Not DeviceSetupModule.IsOfflineMode Then

                        DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(ecu, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, GallaNor.EvneZa.VoceDiDatabaseMenu(MenuItems.ContextMenuData, "CommunicationErrorMessages", "DETAILED_ERROR_FirstCalibration_Address", DeviceSetupModule.LanguageCode, Nothing), False)

                    End If

                    Return False

                End If

                ' Shift between the first calibration start and the euro area. Example: a first
                ' start of &H8000 and a euro area at &H2000 give &H6000, so a calibration at
                ' &H9000 maps to &H3000, the same distance from the euro area as from the first
                ' calibration.
                Dim eeprom_ram_shift_delta As Long = CType(address_type_indirizzo_mappa_inizio.ReadOnlyAddressValue, Long) - CType(address_type_mappa_EURO.ReadOnlyAddressValue, Long)

                ' When the current start lies below the shift, the learn area is reset with
                ' Initialize instead of being set.
                If address_type_indirizzo.ReadOnlyAddressValue >= eeprom_ram_shift_delta Then
                    address_type_EUROMAP_LEARN_AREA.SetAddress(Convert.ToUInt64(address_type_indirizzo.ReadOnlyAddressValue - eeprom_ram_shift_delta))
                Else
                    address_type_EUROMAP_LEARN_AREA.Initialize()
                End If

            End If

            ' Also True when euro_condition is False, which leaves the learn area as the caller
            ' created it.
            Return True

        End Function


#End Region


#Region "lettura fuel learn map caso particolare"

        ''' <summary>
        ''' Takes MaxDownloadBuffer from the selected row when that column exists; a missing column,
        ''' zero or a negative value gives 0. A DBNull or non-numeric cell makes CType throw.
        ''' </summary>
        Private Function GetMaxDownloadBuffer(ByVal PrmNCurrentDevice As Integer, ByVal Prmdaty As DataTable, ByVal PrmDataTableRows() As DataRow) As Integer

            Dim esl_max_download_buffer As Integer = 0
            ' read the max download buffer from ECU, if necessary

            If Prmdaty.Columns.Contains("MaxDownloadBuffer") Then

                esl_max_download_buffer = CType(PrmDataTableRows(PrmNCurrentDevice - 1).Item("MaxDownloadBuffer"), Integer)

                If esl_max_download_buffer <= 0 Then
                    esl_max_download_buffer = 0
                End If

            End If

            Return esl_max_download_buffer

        End Function

        ''' <summary>
        ''' Gets the length through GetLunghezzaTabella from the start and stop address fields or
        ''' the size field of the selected row. On failure it shows the calibration-size message
        ''' online and returns False, which gives 10402.
        ''' </summary>
        Private Function GetCalibrationLength(ByVal PrmNCurrentDevice As Integer, ByVal ecu As String, ByVal PrmDataTableRows() As DataRow, ByRef length_elemento_calibrazione_corrente As Integer) As Boolean

            'read the tables length from the ECU, if necessary
            If Not DeviceSetupModule.ServerNodes(0).ECTCommObj.GetLunghezzaTabella(MainFormHelper.IsOnlineMode, PrmDataTableRows(PrmNCurrentDevice - 1), ecu, "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", length_elemento_calibrazione_corrente, False) Then

                If Not DeviceSetupModule.IsOfflineMode Then

                    DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(ecu, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, GallaNor.EvneZa.VoceDiDatabaseMenu(MenuItems.ContextMenuData, "CommunicationErrorMessages", "DETAILED_ERROR_CalibrationSize", DeviceSetupModule.LanguageCode, Nothing), False)

                End If

                Return False

            End If

            ' Only an allocation test: an array with upper bound length, that is length + 1 bytes,
            ' is created and dropped. A length below -1 or too large to allocate throws and is
            ' reported online with the length, and False is returned.
            Try
                Dim databuff(length_elemento_calibrazione_corrente) As Byte
            Catch ex As Exception
                If Not DeviceSetupModule.IsOfflineMode Then
                    Dim appoggio() As String = {Trim(Str(length_elemento_calibrazione_corrente))}
                    AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 89, appoggio)
                End If
                Return False
            End Try

            Return True

        End Function

        ''' <summary>
        ''' Resolves XA_AMMStartAddress for the selected row. An address that is not OK shows a
        ''' communication message with no detail text and returns False. Without that column it
        ''' returns True and leaves the address as passed.
        ''' </summary>
        Private Function GetCalibrationStartAddress(ByVal PrmNCurrentDevice As Integer, ByVal ecu As String, ByVal dt As DataTable, ByVal PrmDataTableRows() As DataRow, ByRef address_type_indirizzo As AddressS) As Boolean

            'read the tables addresses from the ECU
            If dt.Columns.Contains("XA_AMMStartAddress") Then

                address_type_indirizzo = DeviceSetupModule.ServerNodes(0).ECTCommObj.Get_XA_AMMStartAddress(MainFormHelper.IsOnlineMode, ecu, PrmDataTableRows(PrmNCurrentDevice - 1), "XA_AMMStartAddress")

                If Not address_type_indirizzo.IsOK Then

                    If Not DeviceSetupModule.IsOfflineMode Then

                        DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(ecu, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, "", False)

                    End If

                    Return False

                End If

            End If

            Return True

        End Function

        Private Sub CheckEuroCondition(ByVal ecu As String, ByVal DescriptorMapContent As String, ByVal PrmDataTableRows() As DataRow, ByRef address_type_indirizzo_mappa_inizio As AddressS, ByRef euro_condition As Boolean)

            ' Always evaluates row 0 with the descriptor map content, or with the default chosen
            ' by GetMapDcpOrLegacyDefault. The ByRef address receives the caller's
            ' address_type_mappa_EURO, not the first calibration start.
            euro_condition = DeviceSetupModule.ServerNodes(0).ECTCommObj.CheckEuroCondition(PrmDataTableRows(0), ecu, GallaNor.EvneZa.GetMapDcpOrLegacyDefault(DescriptorMapContent), address_type_indirizzo_mappa_inizio)

        End Sub

        ''' <summary>
        ''' Same lookup as GetCalibrationStartAddress, but on row 0 and with a detailed message.
        ''' Unlike that method, a table without the XA_AMMStartAddress column returns False here, so
        ''' 10401 covers that case before the per-row lookup runs.
        ''' </summary>
        Private Function GetFirstCalibrationAddress(ByVal ecu As String, ByVal dt As DataTable, ByVal PrmDataTableRows() As DataRow, ByRef address_type_indirizzo_mappa_inizio As AddressS) As Boolean

            'read the tables addresses from the ECU
            If dt.Columns.Contains("XA_AMMStartAddress") Then

                address_type_indirizzo_mappa_inizio = DeviceSetupModule.ServerNodes(0).ECTCommObj.Get_XA_AMMStartAddress(MainFormHelper.IsOnlineMode, ecu, PrmDataTableRows(0), "XA_AMMStartAddress")
                If address_type_indirizzo_mappa_inizio.IsOK Then
                    ' ok
                Else

                    If Not DeviceSetupModule.IsOfflineMode Then

                        DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(ecu, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, GallaNor.EvneZa.VoceDiDatabaseMenu(MenuItems.ContextMenuData, "CommunicationErrorMessages", "DETAILED_ERROR_FirstCalibration_Address", DeviceSetupModule.LanguageCode, Nothing), False)

                    End If

                    Return False

                End If

            Else
                Return False

            End If
            Return True

        End Function

        ''' <summary>
        ''' Only checks that the static table start can be read, and the address itself is
        ''' discarded. MergeFuelLearnMap repeats the same check before it changes any map.
        ''' </summary>
        Private Function CheckStaticTableStart(ByVal ecu As String) As Boolean

            If Not DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(MainFormHelper.IsOnlineMode, ecu, False, True).IsOK Then

                If Not DeviceSetupModule.IsOfflineMode Then

                    DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(ecu, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, "", False)

                End If

                Return False

            End If

            Return True

        End Function

        ''' <summary>
        ''' Fills the rows that RicavaInsiemi_download_upload_editable_exportable selects for the
        ''' category, with an empty third argument. Returns False when the count of downloadable
        ''' calibrations is 0, which gives 10007. The array is emptied first, so rows from an
        ''' earlier call do not remain.
        ''' </summary>
        Private Function GetDownloadableCalibrationRows(ByVal PrmDataTable As DataTable, ByVal PrmSoftwareCategory As SoftwareCategory, ByVal PrmReadableCalibrationFileName As String, ByRef PrmDataTableRows() As DataRow) As Boolean

            ReDim PrmDataTableRows(-1)

            Dim cty As New CalibrationTypeCount

            Call DeviceSetupModule.DevicesXml.RicavaInsiemi_download_upload_editable_exportable(PrmDataTable, PrmSoftwareCategory, "", PrmDataTableRows, cty)

            ' se non ci sono calibrazioni scaricabili annullo l'operazione
            If cty.DownloadableCalibrationCount = 0 Then
                Return False

            End If

            Return True

        End Function

        ''' <summary>
        ''' ReadDeviceProperties fills the DataSet and deviceKey. The map switch content, version
        ''' and descriptor map content are all derived from these, and deviceKey is the ECU key the
        ''' caller passes to every later ECU call.
        ''' </summary>
        Private Sub OpenDeviceDatabase(ByVal device_id As String, ByRef dataset As DataSet, ByVal calibration_flag As Boolean, ByRef deviceKey As String, ByRef MapSwitchFieldContent As String, ByRef cp_version As Short, ByRef DescriptorMapContent As String)

            DeviceCalibrationBridge.ReadDeviceProperties(dataset, calibration_flag, device_id, deviceKey)
            MapSwitchFieldContent = DeviceSetupModule.ServerNodes(0).ECTCommObj.GetMapSwitchFieldContent(dataset)

            ' The version is looked up with deviceKey as it stands after LoadDeviceDataset,
            ' so the dataset must be loaded first.
            cp_version = DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).CpVersion

            DescriptorMapContent = DeviceSetupModule.ServerNodes(0).ECTCommObj.ContenutoCampoMapDcpFromOpenedDatabase(dataset)

        End Sub

#End Region


#Region "funzioni checksum"

        ''' <summary>
        ''' Warns, online only, when the ECU's current descriptor IDs for this category and index do
        ''' not include the requested calibration type ID. The ID is upper-cased before the lookup,
        ''' so list entries must be upper case to match. An empty list means no check is made.
        ''' </summary>
        Private Sub CheckDescriptorCalibration(ByVal dataset As DataSet, ByVal ecu As String, ByVal software_category As SoftwareCategory, ByVal caltype_index As Short, ByVal devicefile_CRC_sub_filename_corrente As String)

            Dim calibration_type_variable_offset_A As String
            Dim calibration_type_variable_size_A As Integer
            Dim calibration_type_variable_value_A As Integer

            Dim variableOffsetInDocumentoCorrente As Boolean

            If dataset.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then

                Dim caltype_array() As DataRow
                ' Scans rows of the category for the first one with a non-empty selector offset
                ' and a positive size; rows whose fields fail to convert are skipped by the empty
                ' Catch. The enum in the filter string becomes its number.
                caltype_array = dataset.Tables("CalibrationTypes").Select("Category=" & software_category)

                For Each caltype_row As DataRow In caltype_array

                    Try

                        calibration_type_variable_offset_A = caltype_row.Item("SelectorVariableOffset")
                        calibration_type_variable_size_A = caltype_row.Item("SelectorVariableSize")
                        calibration_type_variable_value_A = caltype_row.Item("SelectorVariableValue")

                        If calibration_type_variable_offset_A <> "" And calibration_type_variable_size_A > 0 Then
                            Exit For
                        End If
                    Catch ex As Exception
                    End Try

                Next

            End If

            Dim descriptor_ids As List(Of String) = DeviceSetupModule.ScanForDevice.GetCurrentDescriptorECU(MainFormHelper.IsOnlineMode, DeviceSetupModule.ServerNodes(0).ECTCommObj, DeviceSetupModule.DevicesXml, ecu, dataset, software_category, caltype_index, variableOffsetInDocumentoCorrente)

            ' se l'utente sta inserendo un file diverso da quello associato al descrittore
            If descriptor_ids.Count > 0 Then

                If Not descriptor_ids.Contains(devicefile_CRC_sub_filename_corrente.ToUpper) Then
                    If Not DeviceSetupModule.IsOfflineMode Then

                        Dim descriptor_list As String
                        descriptor_list = Join(descriptor_ids.ToArray, ",")

                        Dim eslMessaggio(1) As String
                        eslMessaggio(0) = descriptor_list
                        eslMessaggio(1) = devicefile_CRC_sub_filename_corrente

                        Call AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.Exclamation, 159, eslMessaggio)

                    End If
                End If

            End If

        End Sub

#End Region


#Region "gestione file tabella"

        ''' <summary>
        ''' Returns the full path to save to, or an empty string when the user cancels the dialog or
        ''' declines to overwrite. Offline it skips the dialog and joins default_folder with the
        ''' name and extension. Online, the dialog's filter, default extension and title depend on
        ''' the category, the extension saved earlier and the name size limit, and the dialog
        ''' repeats until the base name is accepted.
        ''' </summary>
        Private Function AskCalibrationFileName(ByVal PrmNCategoria As SoftwareCategory, ByVal calibration_type_name As String, ByVal PrmDefaultExtension As String, ByVal data_in_byte_size As Integer, ByVal PrmDefaultFolder As String) As String

            Dim documentoChecksumFilenameByDialog As String = ""
            Dim Numero_record_counter_checksum_corrente As Integer = data_in_byte_size

            If PrmNCategoria = SoftwareCategory.Learn Or data_in_byte_size = 0 Then

                calibration_type_name = ""

            Else

                ' Pads the suggested name with spaces to the limit, cuts it there and trims it.
                ' Example: a limit of 8 turns "ENGINEMAP01" into "ENGINEMA", while "ECU1" stays
                ' "ECU1".
                calibration_type_name = Trim(Left(calibration_type_name & Space(Numero_record_counter_checksum_corrente), Numero_record_counter_checksum_corrente))

            End If

            documentoChecksumFilenameByDialog = calibration_type_name

            If DeviceSetupModule.IsOfflineMode Then
                ' Offline there is no dialog and no overwrite question.
                Return Path.Combine(PrmDefaultFolder, documentoChecksumFilenameByDialog & PrmDefaultExtension)
            End If

            Dim documentoChecksumFilename As String
            Dim CustomExtensionNew_Future As String = ""
            Dim saved_default_extension As String
            Dim caption_dialog_text As String

            Select Case PrmNCategoria

                Case SoftwareCategory.Main
                    CustomExtensionNew_Future = "Main calibration file (*.TAB)|*.TAB"
                    ' XML variants are offered only once DeviceSetupModule.Initialized is set; the
                    ' same holds for the Learn and Settings filters.
                    If DeviceSetupModule.Initialized Then
                        CustomExtensionNew_Future &= "|XML Main calibration file (*.TABX)|*.TABX"
                    End If

                Case SoftwareCategory.Learn
                    CustomExtensionNew_Future = "Learn calibration file (*.LRN)|*.LRN"
                    If DeviceSetupModule.Initialized Then
                        CustomExtensionNew_Future &= "|XML Learn calibration file (*.LRNX)|*.LRNX"
                    End If

                Case SoftwareCategory.Settings
                    CustomExtensionNew_Future = "Setup calibration file (*.ECF)|*.ECF"
                    If DeviceSetupModule.Initialized Then
                        CustomExtensionNew_Future &= "|XML Setup calibration file (*.ECFX)|*.ECFX"
                    End If

                Case SoftwareCategory.Custom
                    ' Custom categories build the filter from the default extension itself,
                    ' upper-cased and passed through
                    ' AddStartingDotToExtensionIfMissingAndConvertToUpperCase.
                    Dim DocumentoFilename As String = FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(PrmDefaultExtension.Trim.ToUpper)
                    CustomExtensionNew_Future = "Custom calibration file (*" & DocumentoFilename & ")|*" & DocumentoFilename

            End Select

            CustomExtensionNew_Future &= filtroAltreCalibrazioniBin
            CustomExtensionNew_Future &= filtroAltreCalibrazioniSxx_Save1

            ' The default extension is kept only if the filter text contains it, as a
            ' case-sensitive substring; otherwise it is cleared.
            If Not CustomExtensionNew_Future.Contains(PrmDefaultExtension) Then
                ' se l'estensione definita per categoria NON contiene quella attuale
                ' annulliamo tale estensione - prendera l'estensione suggerita

                PrmDefaultExtension = ""

            End If

            ' An extension saved by an earlier successful download of this category replaces the
            ' default when the filter contains it, for example ".TABX" after a previous XML save.
            saved_default_extension = DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(
                DeviceSetupModule.RemoteDevice,
                DeviceSetupModule.AlterDevice,
                Constants.DeviceHelpers.SettingsSection,
                "MemoryInterface",
                "DefaultEXT" & CStr(CByte(PrmNCategoria)).Trim,
                False).Trim
            If saved_default_extension <> "" Then
                If CustomExtensionNew_Future.Contains(saved_default_extension) Then
                    PrmDefaultExtension = saved_default_extension
                End If
            End If

            ' Example: ".TAB" becomes "TAB" before it is passed to SalvaFile.
            PrmDefaultExtension = Replace(PrmDefaultExtension, ".", "")

            If PrmNCategoria = SoftwareCategory.Learn Or data_in_byte_size = 0 Then
                caption_dialog_text = MenuItems.GetOpenFileMenuItem("SAVE_CALIBRATION_TITLE", "STANDARD_SAVE")
            Else
                ' The title shows the allowed name length, for example " (1->16)" for a 16-byte
                ' name field.
                caption_dialog_text = MenuItems.GetOpenFileMenuItem("SAVE_CALIBRATION_TITLE", "STANDARD_SAVE") & " (1->" & Trim(Str(Numero_record_counter_checksum_corrente)) & ")"
            End If

            Dim file_name_ok As Boolean
            ' Repeats until the base name is non-empty, within the size limit when one applies, a
            ' valid Windows file name, and passes the character check against letters, digits,
            ' space, hyphen and underscore. Cancelling returns an empty string at once.
            Do
                If DialogModule.SalvaFile(
                    My.Forms.frmMDI, documentoChecksumFilenameByDialog, caption_dialog_text, calibration_type_name, PrmDefaultExtension,
                    CustomExtensionNew_Future, PrmDefaultFolder, False) = False Then
                    Return ""
                End If

                ' The length check uses the name without folder and extension: with a limit of 8,
                ' ENGINE01.TAB passes and ENGINE012.TAB asks again.
                documentoChecksumFilename = FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(documentoChecksumFilenameByDialog)

                If PrmNCategoria = SoftwareCategory.Learn Or data_in_byte_size = 0 Then
                    file_name_ok = Len(documentoChecksumFilename) > 0
                Else
                    file_name_ok = Len(documentoChecksumFilename) > 0 And Len(documentoChecksumFilename) <= Numero_record_counter_checksum_corrente
                End If
            Loop Until file_name_ok AndAlso
                (FileModule.FilenameIsAValidWindowsFileName(documentoChecksumFilename) And
                 Not StringModule.Caratteri_proibiti(documentoChecksumFilename, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_"))

            ' Overwriting needs an explicit Yes, and the question defaults to No.
            If IO.File.Exists(documentoChecksumFilenameByDialog) Then
                Dim strMsg() As String
                strMsg = {documentoChecksumFilenameByDialog}
                If AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 25, strMsg) <> MsgBoxResult.Yes Then
                    Return ""
                End If
            End If

            Return documentoChecksumFilenameByDialog

        End Function

#End Region


#Region "mappe learn boost e fuel"

        ''' <summary>
        ''' Reads num_brk_x * num_brk_y one-byte learn values and as many boost map values from the
        ''' ECU, adds each learn value minus 128 to its map value, and clamps the result to 0..255.
        ''' It writes the results into the buffer at boost_map_offset and saves the whole buffer. A
        ''' read failure returns 10200, a failed save 10410, and success 0.
        ''' </summary>
        Private Function MergeBoostLearnMap(ByVal file_name As String,
                                            ByVal device_binary_format As Boolean,
                                            ByVal alignment As Integer,
                                            ByVal base_address As ULong,
                                            ByVal ecu As String,
                                            ByVal device_id As String,
                                            ByVal calibration_type_id As String,
                                            ByVal boost_learn_address As ULong,
                                            ByVal num_brk_x As Integer,
                                            ByVal num_brk_y As Integer,
                                            ByVal map_base_address As ULong,
                                            ByVal boost_map_offset As ULong,
                                            ByRef devicefile_array_buffer() As Byte) As Integer

            Dim read_value As ULong
            Dim read_count As Integer
            Dim operation_result As Integer = 0
            Dim counter, new_value As Integer
            Dim boost_map_address As ULong
            Dim boost_values(), learn_values() As Integer
            Dim read_buffer As Byte() = {}

            ' ReDim with this upper bound creates one spare element, and the loops stop at UBound
            ' - 1, so exactly x * y values are read; 8 by 8 gives 64 reads.
            ReDim learn_values(num_brk_x * num_brk_y)
            Dim save_message As String

            For counter = 0 To UBound(learn_values) - 1
                ' Each read is one byte at consecutive addresses. The first failure stops the
                ' merge before the buffer is touched.
                If Not DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(MainFormHelper.IsOnlineMode, ecu, CULng(boost_learn_address + counter), 1, read_count, read_value, read_buffer) Then
                    If Not DeviceSetupModule.IsOfflineMode Then
                        DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(ecu, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, GallaNor.EvneZa.VoceDiDatabaseMenu(MenuItems.ContextMenuData, "CommunicationErrorMessages", "DETAILED_ERROR_BoostLearnMap", DeviceSetupModule.LanguageCode, Nothing), False)
                    End If
                    operation_result = 10200
                    Return operation_result
                End If
                learn_values(counter) = CInt(read_value)
            Next

            ' The boost map is read from the ECU, not from the buffer, at the calibration start
            ' plus the map offset.
            boost_map_address = map_base_address + boost_map_offset

            ReDim boost_values(num_brk_x * num_brk_y)
            For counter = 0 To UBound(boost_values) - 1
                If Not DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(MainFormHelper.IsOnlineMode, ecu, CULng(boost_map_address + counter), 1, read_count, read_value, read_buffer) Then
                    If Not DeviceSetupModule.IsOfflineMode Then
                        DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(ecu, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, GallaNor.EvneZa.VoceDiDatabaseMenu(MenuItems.ContextMenuData, "CommunicationErrorMessages", "DETAILED_ERROR_BoostMap", DeviceSetupModule.LanguageCode, Nothing), False)
                    End If
                    operation_result = 10200
                    Return operation_result
                End If
                boost_values(counter) = CInt(read_value)
            Next

            ' applico la correzione learn alla mappa boost
            For counter = 0 To UBound(boost_values) - 1
                ' 128 is the neutral learn value. Example: map 100 with learn 140 gives 112; map
                ' 250 with learn 150 gives 272, clamped to 255; map 10 with learn 100 gives -18,
                ' clamped to 0.
                new_value = boost_values(counter) + (learn_values(counter) - 128)
                If new_value > 255 Then
                    new_value = 255
                End If
                If new_value < 0 Then
                    new_value = 0
                End If
                boost_values(counter) = new_value
            Next

            ' boost_map_offset serves as a buffer index because the buffer begins at the
            ' calibration address, so the offset plus x * y must stay inside the buffer. Only
            ' bytes that differ are written.
            For counter = CInt(boost_map_offset) To CInt(boost_map_offset + num_brk_x * num_brk_y - 1)
                If boost_values(CInt(counter - boost_map_offset)) <> devicefile_array_buffer(counter) Then
                    devicefile_array_buffer(counter) = CByte(boost_values(CInt(counter - boost_map_offset)))
                End If
            Next

            save_message = ""
            ' Saves the whole buffer again, including the name stamp and any fuel learn changes
            ' already in it.
            If Not CalibrationModule.SalvaBuffer(base_address, file_name, devicefile_array_buffer, alignment, device_binary_format, device_id, calibration_type_id, "", save_message) Then
                If Not DeviceSetupModule.IsOfflineMode Then
                    Dim strMsg() As String = {save_message}
                    AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.Critical, 225, strMsg)
                End If
                Return 10410
            End If

            Return operation_result

        End Function

        ''' <summary>
        ''' Collects injection-time map offsets: index 0 comes from XAV_OffsetTInjMapValue, then one
        ''' entry per letter from B on (XAV_OffsetTInjMapBValue, XAV_OffsetTInjMapCValue, and so on)
        ''' until a field does not resolve. By default only map 0 is flagged active. When extra maps
        ''' exist and the active-map byte field resolves to a non-zero offset, the byte read from
        ''' the ECU sets the flags instead.
        ''' </summary>
        Private Sub ReadTinjMapOffsets(ByVal ecu As String, ByVal base_address As ULong, ByVal device_row As DataRow, ByRef tinj_map_offsets() As Integer, ByRef tinj_map_active_flags() As Integer)

            Dim field_name As String
            Dim letter_code As Integer
            Dim address_value As ULong
            Dim active_map_offset As ULong
            Dim active_map_value As ULong
            Dim read_buffer As Byte() = {}

            ReDim tinj_map_active_flags(0)
            tinj_map_active_flags(0) = 1
            ReDim tinj_map_offsets(0)

            field_name = "XAV_OffsetTInjMapValue"
            DeviceSetupModule.ServerNodes(0).ECTCommObj.ValoreSToAssoluto(MainFormHelper.IsOnlineMode, ecu, device_row, field_name, address_value)
            tinj_map_offsets(0) = CInt(address_value)

            Dim map_count As Integer
            Dim read_count As Integer

            ' Stops at the first letter that does not resolve: with B and C present and D missing,
            ' there are three offsets even if E exists.
            For letter_code = StringModule.ASCASCII("B") To StringModule.ASCASCII("Z")
                field_name = "XAV_OffsetTInjMap" & StringModule.ChrASCII(letter_code) & "Value"
                If Not DeviceSetupModule.ServerNodes(0).ECTCommObj.ValoreSToAssoluto(MainFormHelper.IsOnlineMode, ecu, device_row, field_name, address_value) Then
                    Exit For
                End If
                map_count += 1
                ReDim Preserve tinj_map_offsets(map_count)
                ' An offset too large for Integer is stored as 0 after a debug print.
                Try
                    tinj_map_offsets(map_count) = CInt(address_value)
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrint(ex.Message)
                    tinj_map_offsets(map_count) = 0
                End Try
            Next

            If map_count <> 0 Then
                field_name = "XAV_OffsetActiveTinjMapByteValue"
                If DeviceSetupModule.ServerNodes(0).ECTCommObj.ValoreSToAssoluto(MainFormHelper.IsOnlineMode, ecu, device_row, field_name, address_value) Then
                    active_map_offset = address_value
                    If active_map_offset <> 0 Then
                        ' ReDim without Preserve zeroes every flag, including map 0's, so the byte
                        ' read at base_address plus the offset alone decides. Example: three maps
                        ' and byte &H05 give flags {1,0,1}, with bit 0 for the first map.
                        ReDim tinj_map_active_flags(map_count)
                        DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(MainFormHelper.IsOnlineMode, ecu, base_address + active_map_offset, 1, read_count, active_map_value, read_buffer)
                        For bit_index As Integer = 0 To UBound(tinj_map_active_flags)
                            Dim bit_mask As Integer = CInt(2 ^ bit_index)
                            If (CLng(active_map_value) And bit_mask) = bit_mask Then
                                tinj_map_active_flags(bit_index) = 1
                            End If
                        Next
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Reads num_brk_x * num_brk_y learn values from learn_address + offset_tinj_learn. For
        ''' each active map it reads the same number of injection-time values, multiplies each by
        ''' its learn value over the neutral value, clamps the result, writes it back big-endian
        ''' into the buffer, and finally saves the file once. Every active map uses the same learn
        ''' table. Returns 10200 on a read or static table failure, 10410 on a failed save,
        ''' otherwise 0.
        ''' </summary>
        Private Function MergeFuelLearnMap(ByVal file_name As String,
                                           ByVal device_binary_format As Boolean,
                                           ByVal alignment As Integer,
                                           ByVal ecu As String,
                                           ByVal device_id As String,
                                           ByVal calibration_type_id As String,
                                           ByVal base_address As ULong,
                                           ByVal learn_address As ULong,
                                           ByVal offset_tinj_lim As Integer,
                                           ByVal offset_tinj_learn As Integer,
                                           ByVal num_brk_x As Integer,
                                           ByVal num_brk_y As Integer,
                                           ByVal num_brk_t As Integer,
                                           ByVal tinj_map_active_flags() As Integer,
                                           ByVal tinj_map_offsets() As Integer,
                                           ByVal fuel_learn_value_size As Byte,
                                           ByVal tinj_value_size As Byte,
                                           ByRef devicefile_array_buffer() As Byte) As Integer

            Dim read_value As ULong
            Dim read_count As Integer
            Dim operation_result As Integer = 0
            Dim tinj_map_address, learn_map_address As ULong
            Dim counter As Integer
            Dim new_value As Double
            Dim tinj_values As UInteger() = {}
            Dim learn_values As UInteger() = {}
            Dim map_index, map_offset, selected_breakpoint, breakpoint_counter, breakpoint_offset As Integer
            Dim read_buffer As Byte() = {}

            learn_map_address = CULng(learn_address + offset_tinj_learn)

            ' Array.Resize sets the length rather than the upper bound, so the loop to UBound
            ' reads exactly x * y values.
            Array.Resize(learn_values, num_brk_x * num_brk_y)

            Dim old_value As UInteger
            Dim save_message As String

            For counter = 0 To UBound(learn_values)
                ' Values are fuel_learn_value_size bytes apart; with 2-byte values the tenth value
                ' is read at the learn address plus 18.
                If Not DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(MainFormHelper.IsOnlineMode, ecu, CULng(learn_map_address + counter * fuel_learn_value_size), fuel_learn_value_size, read_count, read_value, read_buffer) Then
                    If Not DeviceSetupModule.IsOfflineMode Then
                        DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(ecu, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, GallaNor.EvneZa.VoceDiDatabaseMenu(MenuItems.ContextMenuData, "CommunicationErrorMessages", "DETAILED_ERROR_FuelLearnMap", DeviceSetupModule.LanguageCode, Nothing), False)
                    End If
                    operation_result = 10200
                    Return operation_result
                End If
                learn_values(counter) = CUInt(read_value)
            Next

            ' If the static table start cannot be read, the method returns 10200 after the learn
            ' values were read, and no map is changed or saved.
            If Not DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(MainFormHelper.IsOnlineMode, ecu, False, True).IsOK Then

                If Not DeviceSetupModule.IsOfflineMode Then
                    DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(ecu, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, "", False)
                End If
                operation_result = 10200

            Else

                For map_index = 0 To UBound(tinj_map_active_flags)

                    If tinj_map_active_flags(map_index) = 1 Then

                        map_offset = tinj_map_offsets(map_index)

                        Dim max_value, learn_unity As Long
                        Dim correction As Double
                        Dim byte_counter, buffer_position As Integer
                        Dim value_bytes() As Byte
                        Dim breakpoint_form As FrmListaStringhePlain
                        Dim breakpoint_row As DataRow

                        ' With more than one temperature breakpoint, the user picks one from a
                        ' list numbered 1 to num_brk_t.
                        If num_brk_t > 1 Then

                            breakpoint_form = New FrmListaStringhePlain
                            FormAndControlModule.Carico_lingua_form(MenuItems.MainMenuData, DeviceSetupModule.LanguageCode, breakpoint_form, "frmListaStringhePlain", False)
                            breakpoint_form.My_MultiSelectFlag = False
                            breakpoint_form.My_RecordsCount = 0
                            breakpoint_form.My_Record = Nothing
                            breakpoint_form.My_List = New DataTable
                            breakpoint_form.My_Rowfilter = ""
                            breakpoint_form.My_List.Columns.Add(CommonModuleAC.AggiungiCampo("BreakPoint", 3, Nothing))
                            breakpoint_form.Text = DeviceGridUtilities.GetLocalizedMenuItem("frmReceive", "TEXT4", Nothing)

                            For breakpoint_counter = 1 To num_brk_t
                                breakpoint_row = breakpoint_form.My_List.NewRow
                                breakpoint_row("BreakPoint") = Str(breakpoint_counter)
                                breakpoint_form.My_List.Rows.Add(breakpoint_row)
                            Next

                            breakpoint_form.My_ColumnNamesToShowInTheVariableList = New String(0, 1) {}
                            breakpoint_form.My_ColumnNamesToShowInTheVariableList(0, 0) = "BreakPoint"
                            breakpoint_form.My_ColumnNamesToShowInTheVariableList(0, 1) = "Break Point"
                            breakpoint_form.CaricaValori()
                            breakpoint_form.ShowDialog(My.Forms.frmMDI)

                            ' Closing the list without a choice returns 0 at once and skips the
                            ' save here, so buffer changes already made for earlier maps in this
                            ' loop are not written by this method.
                            If breakpoint_form.My_Record Is Nothing Then
                                breakpoint_form.Dispose()
                                Return operation_result
                            End If

                            ' Val ignores the leading space that Str put in front of the stored
                            ' breakpoint number.
                            selected_breakpoint = CInt(Val(breakpoint_form.My_Record(0)("BreakPoint")))
                            If selected_breakpoint = 1 Then
                                breakpoint_offset = 0
                            Else
                                ' The stride per breakpoint is x * y + x + y + 1. Example: 16 by
                                ' 16 gives 256 + 16 + 16 + 1 = 289, so choosing breakpoint 3 adds
                                ' 578.
                                breakpoint_offset = (num_brk_x * num_brk_y + num_brk_x + num_brk_y + 1) * (selected_breakpoint - 1)
                            End If
                            breakpoint_form.Dispose()

                        Else
                            breakpoint_offset = 0
                        End If

                        map_offset = map_offset + breakpoint_offset

                        ' Largest storable value: 255 for 1-byte values and 65535 for 2-byte
                        ' values.
                        max_value = CLng(256 ^ tinj_value_size - 1)
                        tinj_map_address = CULng(base_address + map_offset)

                        Array.Resize(tinj_values, num_brk_x * num_brk_y)

                        For counter = 0 To UBound(tinj_values)
                            If Not DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(MainFormHelper.IsOnlineMode, ecu, CULng(tinj_map_address + counter * tinj_value_size), tinj_value_size, read_count, read_value, read_buffer) Then
                                If Not DeviceSetupModule.IsOfflineMode Then
                                    DeviceSetupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(ecu, MenuItems.ContextMenuData, DeviceSetupModule.DefaultLanguage, GallaNor.EvneZa.VoceDiDatabaseMenu(MenuItems.ContextMenuData, "CommunicationErrorMessages", "DETAILED_ERROR_FuelMap", DeviceSetupModule.LanguageCode, Nothing), False)
                                End If
                                operation_result = 10200
                                Return operation_result
                            End If
                            tinj_values(counter) = CUInt(read_value)
                        Next

                        ' Neutral learn value: 128 for 1-byte and 32768 for 2-byte learn values,
                        ' so a learn value equal to it leaves the map value unchanged.
                        learn_unity = CLng(256 ^ fuel_learn_value_size / 2)

                        ' applico la correzione learn alla mappa tinj
                        For counter = 0 To UBound(tinj_values)
                            old_value = tinj_values(counter)
                            new_value = tinj_values(counter)
                            ' Example with 1-byte values: map 200 with learn 144 gives 200 * 1.125
                            ' = 225; map 220 with learn 160 gives 275, clamped to 255. CUInt
                            ' rounds to the nearest whole number, with halves going to even.
                            correction = learn_values(counter) / learn_unity
                            new_value *= correction
                            If new_value > max_value Then
                                new_value = max_value
                            End If
                            If new_value < 0 Then
                                new_value = 0
                            End If
                            tinj_values(counter) = CUInt(new_value)
                            ' Changed values are only logged; the comparison does not affect what
                            ' is written.
                            If tinj_values(counter) <> old_value Then
                                CommonModuleAC.SuperDebugPrint("diff:" & Str(old_value) & Str(tinj_values(counter)))
                            End If
                        Next

                        ' Writes start at map_offset, which already includes the breakpoint
                        ' offset, and use buffer indexes because the buffer begins at
                        ' base_address.
                        buffer_position = map_offset
                        value_bytes = New Byte(tinj_value_size - 1) {}

                        For counter = 0 To num_brk_x * num_brk_y - 1
                            For byte_index As Integer = 1 To tinj_value_size
                                ' Big-endian split: with 2-byte values, 4660 (&H1234) becomes &H12
                                ' and then &H34; 1-byte values are written as they are.
                                value_bytes(byte_index - 1) = CByte((tinj_values(counter) \ CLng(256 ^ (tinj_value_size - byte_index))) And 255)
                            Next
                            For byte_counter = 0 To tinj_value_size - 1
                                devicefile_array_buffer(buffer_position) = value_bytes(byte_counter)
                                buffer_position += 1
                            Next
                        Next

                    End If

                Next

                save_message = ""
                ' A single save after all active maps, with the caller's S-record value plus 2 as
                ' alignment.
                If Not CalibrationModule.SalvaBuffer(base_address, file_name, devicefile_array_buffer, alignment, device_binary_format, device_id, calibration_type_id, "", save_message) Then
                    If Not DeviceSetupModule.IsOfflineMode Then
                        Dim strMsg() As String = {save_message}
                        AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.Critical, 225, strMsg)
                    End If
                    Return 10410
                End If

            End If

            Return operation_result

        End Function

#End Region


#Region "elenco calibrazioni"

        ''' <summary>
        ''' Appends to calibration_ids the IDs of CalibrationTypes rows of the given category,
        ''' without clearing the list first; Custom rows are also filtered by extension when one is
        ''' given. An error in a category's lookup, such as a missing table, is swallowed and leaves
        ''' the list as it was. descriptor_index changes only when the number saved under
        ''' device_id/Descriptor is not -1 and is below the list count.
        ''' </summary>
        Public Sub FillCalibrationIds(ByVal device_id As String, ByVal dataset As DataSet, ByVal software_category As Integer, ByVal custom_extension As String, ByRef calibration_ids As List(Of String), ByRef descriptor_index As Integer)

            Dim saved_descriptor_index As Integer

            Select Case software_category
                Case SoftwareCategory.Main
                    Try
                        ' The enum is concatenated as its numeric value, so the filter compares
                        ' Category with a number.
                        For Each calibration_row As DataRow In dataset.Tables("CalibrationTypes").Select("Category=" & SoftwareCategory.Main)
                            calibration_ids.Add(CStr(calibration_row("ID")))
                        Next
                    Catch ex As Exception
                    End Try

                Case SoftwareCategory.Learn
                    Try
                        For Each calibration_row As DataRow In dataset.Tables("CalibrationTypes").Select("Category=" & SoftwareCategory.Learn)
                            calibration_ids.Add(CStr(calibration_row("ID")))
                        Next
                    Catch ex As Exception
                    End Try

                Case SoftwareCategory.Settings
                    Try
                        For Each calibration_row As DataRow In dataset.Tables("CalibrationTypes").Select("Category=" & SoftwareCategory.Settings)
                            calibration_ids.Add(CStr(calibration_row("ID")))
                        Next
                    Catch ex As Exception
                    End Try

                Case SoftwareCategory.Custom
                    Try
                        Dim filter_expression As String = "Category=" & CByte(SoftwareCategory.Custom)
                        If custom_extension <> "" Then
                            ' The extension is upper-cased, trimmed of spaces and then of dots,
                            ' and single quotes are doubled for the filter expression. Example: "
                            ' .bin " becomes "BIN".
                            filter_expression &= " AND CustomDescriptorCalibrationExtension = '" & custom_extension.ToUpper.Trim.Trim("."c).Replace("'", "''") & "'"
                        End If
                        For Each calibration_row As DataRow In dataset.Tables("CalibrationTypes").Select(filter_expression)
                            calibration_ids.Add(CStr(calibration_row("ID")))
                        Next
                    Catch ex As Exception
                    End Try

            End Select

            Try
                ' A missing or non-numeric setting makes CInt throw, and that case is treated as
                ' -1.
                saved_descriptor_index = CInt(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(
                    DeviceSetupModule.RemoteDevice,
                    DeviceSetupModule.AlterDevice,
                    Constants.DeviceHelpers.SettingsSection,
                    device_id,
                    "Descriptor",
                    False))
            Catch ex As Exception
                saved_descriptor_index = -1
            End Try

            If saved_descriptor_index <> -1 AndAlso calibration_ids.Count > 0 AndAlso calibration_ids.Count > saved_descriptor_index Then
                descriptor_index = saved_descriptor_index
            End If

        End Sub

#End Region

    End Module
End Namespace
