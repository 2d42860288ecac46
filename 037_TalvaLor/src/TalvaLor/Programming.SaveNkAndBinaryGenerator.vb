Imports GallaNor
Imports GallaNor.CommonModuleAC
Imports System.IO
Imports System.Runtime.InteropServices

Namespace TalvaLor
Partial Public Class Programming
    Implements IDisposable



    ''' <summary>
    ''' Generates the output buffer and its final file name for the current device. The name can
    ''' come from a save dialog or from NomeFinaleImposto. On success it returns NoError, the
    ''' generated bytes are in CptHdrOutputBuffer, Protetto is set, and NomeFinaleImposto holds the
    ''' full path with its final extension. When silent is True, no message boxes or input boxes are
    ''' shown, an existing file is accepted, and SerialNumber_DaEsterno is used as both the start
    ''' and the end serial.
    ''' </summary>
    Public Function Salva_NK(ByVal ownerform As Form, ByVal SerialNumber_DaEsterno As Integer, ByVal Local_database As DataSet, ByVal databaseIsEncrypted As Boolean, ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String, ByRef GenericHybridData As HybridData, ByVal Percorso_Originale As String, ByVal File_Originale As String, ByVal Estensione_Originale As String, ByVal ChiaveTitolo As String, ByRef CptHdrOutputBuffer() As Byte, ByRef NomeFinaleImposto As String, ByRef Protetto As Boolean, ByRef errorList As List(Of String), ByVal SerialRequest As Boolean, ByVal IsACalibration As Boolean, ByVal CalibrationType As Integer, ByVal indiceCalibrazioneAssolutoSenzaFiltratura0Based As Integer, ByVal CRP_output_is_ignored As Integer, ByVal silent As Boolean) As MEMORYINTERFACEERRORS_enum

        Dim InputCancelled As Boolean
        Dim NomeFile_senzaEstensione As String = ""
        Dim Risultato As MEMORYINTERFACEERRORS_enum

        ' This initial value is what the caller gets on every path that does not set the result.
        ' That covers a cancelled dialog, a cancelled serial prompt, an empty PrgProgrammerHeader
        ' table and missing MemoryMap rows. Those failures only add to errorList.
        Risultato = MEMORYINTERFACEERRORS_enum.UnhandledProgrammingError

        ' NomeFinaleImposto is ByRef, so the caller also gets the upper-cased value back. Only
        ' names are upper-cased: the folders keep their case (file names are case-sensitive on
        ' some systems).
        File_Originale = UCase(File_Originale)
        Estensione_Originale = UCase(Estensione_Originale)
        ChiaveTitolo = UCase(ChiaveTitolo)
        If NomeFinaleImposto <> "" Then NomeFinaleImposto = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(NomeFinaleImposto), UCase(System.IO.Path.GetFileName(NomeFinaleImposto)))

        Dim Dialogbox_Result As Boolean
        Dim Msgbox_Result As MsgBoxResult
        Dim FileType As String
        ' The extension becomes a MemoryMap ID. For example, ".hex" is upper-cased above to ".HEX"
        ' and becomes "HEX" here.
        Dim Extension_withoutdot As String = Replace(Estensione_Originale, ".", "")
        Dim DeviceFileHasPriority As Boolean
        Dim AppID As Integer
        Dim ProtocolType As Byte
        Dim KernelID As Integer
        Dim BitRate_Kernel As Integer
        Dim BitRate_App As Integer
        Dim FrameDelay As Integer
        Dim EcuInfo As String
        Dim FlashCodeStart As Integer
        Dim FlashCodeSize As Integer
        Dim startSerialNumber As Integer
        Dim finalSerialNumber As Integer
        Dim Deviceid_string As String
        Dim serial_string As String
        Dim A_LocalDB_CommunicationLineSettings As DataTable
        Dim A_LocalDB_PrgProgrammerHeader As DataTable
        Dim A_LocalDB_MemoryMap As DataTable
        Dim instanceToBeRead As Integer
        Dim A_LocalDB_MemoryMap_rows() As DataRow

        ' Calibrations look up a fixed ID in place of the file's own extension: type 1 uses TAB,
        ' type 2 uses LRN and type 3 uses ECF. Any other type keeps the original extension.
        If IsACalibration Then
            Select Case CalibrationType
                Case 1
                    Extension_withoutdot = Replace(".TAB", ".", "")
                Case 2
                    Extension_withoutdot = Replace(".LRN", ".", "")
                Case 3
                    Extension_withoutdot = Replace(".ECF", ".", "")
            End Select
        End If

        ' Both exports must exist before dongleContainKeys is called inside the loop.
        DeviceFileHasPriority = DllFunctionChecker.FunctionExists_in_32bit_DLL("bingen.dll", "dongleIsConnected") And _
                    DllFunctionChecker.FunctionExists_in_32bit_DLL("bingen.dll", "dongleContainKeys")

        ' Without a forced name, the save dialog repeats until the user picks a name or cancels.
        ' The dongle state is read again on every pass.
        If NomeFinaleImposto = "" Then
            Dialogbox_Result = False
            Do
                Dim DeviceFileHasPriority2 As Boolean = False
                If DeviceFileHasPriority Then
                    DeviceFileHasPriority2 = (BinaryGeneratorNative.BinaryGeneratorInterop.dongleContainKeys() = 1)
                End If
                ' A connected dongle, or one holding keys, offers CPT as the dialog's file type. A
                ' non-zero CRP_output_is_ignored always offers HDR. This choice only affects the
                ' dialog; the final extension is decided after generation.
                If (BinaryGeneratorNative.BinaryGeneratorInterop.dongleIsConnected() = 1 Or DeviceFileHasPriority2) And CRP_output_is_ignored = 0 Then
                    FileType = "CPT"
                Else
                    FileType = "HDR"
                End If
                ' Despite its name, NomeFile_senzaEstensione receives the full path chosen in the
                ' dialog.
                If DialogModule.SalvaFile(ownerform, NomeFile_senzaEstensione, Determina_titolo_filedialog(ChiaveTitolo, "STANDARD_SAVE"), File_Originale, FileType, "", Percorso_Originale, False) Then
                    Dim fullpath As String = NomeFile_senzaEstensione
                    If System.IO.File.Exists(fullpath) Then
                        If silent Then
                            Dialogbox_Result = True
                            Exit Do
                        Else
                            Dim params() As String = New String() {Environment.NewLine + NomeFile_senzaEstensione}
                            ' Cancel abandons the save, and Yes accepts overwriting the file. Any
                            ' other answer goes back to the top of the loop and shows the dialog
                            ' again.
                            Msgbox_Result = Filtered_Gestione_MsgBox(ownerform, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.OkCancel, Messaggio_ResetCan_Index, params)
                            If Msgbox_Result = MsgBoxResult.Cancel Then
                                Dialogbox_Result = False
                                Exit Do
                            End If
                            If Msgbox_Result = MsgBoxResult.Yes Then
                                Dialogbox_Result = True
                                Exit Do
                            End If
                        End If
                    Else
                        Dialogbox_Result = True
                        Exit Do
                    End If
                Else
                    ' A cancelled dialog ends the loop without a name, so nothing after this point
                    ' runs.
                    Dialogbox_Result = False
                    Exit Do
                End If
            Loop
        Else
            ' A forced name skips both the dialog and the overwrite question.
            Dialogbox_Result = True
            NomeFile_senzaEstensione = NomeFinaleImposto
        End If

        If Dialogbox_Result Then
            serial_string = ""
            Dim MMFileLoaded As Boolean
            ' serial_string is set to empty first. After this call it is used as the key into
            ' DeviceRegistry.DevIDVAR, both here and in ChiamaBinGen.
            DeviceProperties.Get_MainDevice_Properties_ByDeviceName(_remoteAgent, _devicesXml, _communication, DeviceList, False, MMFileLoaded, False, False, Local_database, databaseIsEncrypted, DeviceFileFullPathWithMultiDeviceIDIFRequired, serial_string)
            A_LocalDB_CommunicationLineSettings = Local_database.Tables("CommunicationLineSettings")
            ' An empty CommunicationLineSettings table is the only database check that sets a
            ' specific error code.
            If A_LocalDB_CommunicationLineSettings.Rows.Count = 0 Then
                errorList.Add("CommunicationLineSettings has no records")
                If Not silent Then Filtered_Gestione_MsgBox(ownerform, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 191, New String() {" (CommunicationLineSettings)"})
                Risultato = MEMORYINTERFACEERRORS_enum.TheTargetDeviceDatabaseIsCorruptedOrNeedsUpdating
            Else
                ' Only the first row is read. If the table has no BitRate_Kernel column, the
                ' kernel bit rate equals the application bit rate.
                BitRate_App = A_LocalDB_CommunicationLineSettings.Rows(0)("BitRate")
                BitRate_Kernel = BitRate_App
                If A_LocalDB_CommunicationLineSettings.Columns.Contains("BitRate_Kernel") Then
                    BitRate_Kernel = A_LocalDB_CommunicationLineSettings.Rows(0)("BitRate_Kernel")
                End If
                A_LocalDB_PrgProgrammerHeader = Local_database.Tables("PrgProgrammerHeader")
                If A_LocalDB_PrgProgrammerHeader.Rows.Count = 0 Then
                    errorList.Add("PrgProgrammerHeader has no records")
                    If Not silent Then Filtered_Gestione_MsgBox(ownerform, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 191, New String() {" (PrgProgrammerHeader)"})
                Else
                    Dim A_LocalDB_PrgProgrammerHeader_row As DataRow = A_LocalDB_PrgProgrammerHeader.Rows(0)
                    AppID = DeviceRegistry.DevIDVAR(serial_string).AskBaseCANId_Application_IDEFI
                    ' Val accepts text that is not a number and gives 0 for it, so a bad
                    ' PhysicalLayer or KernelID becomes 0 rather than raising an error.
                    ProtocolType = CByte(Val(A_LocalDB_PrgProgrammerHeader_row("PhysicalLayer")))
                    KernelID = CInt(Val(A_LocalDB_PrgProgrammerHeader_row("KernelID")))
                    FrameDelay = A_LocalDB_PrgProgrammerHeader_row("FrameDelay")
                    EcuInfo = A_LocalDB_PrgProgrammerHeader_row("EcuInfo")
                    A_LocalDB_MemoryMap = Local_database.Tables("MemoryMap")
                    ' Str adds a leading space to a positive number, so the filter reads
                    ' "ToDeviceVia= 2", which DataTable.Select accepts. At least one row must
                    ' match, even for a calibration.
                    If A_LocalDB_MemoryMap.Select("ToDeviceVia=" + Str(CByte(2))).Length = 0 Then
                        errorList.Add("MemoryMap has no records matching the condition: ToDeviceVia=" + Str(CByte(2)))
                        If Not silent Then Filtered_Gestione_MsgBox(ownerform, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 191, New String() {" (MemoryMap)"})
                    Else
                        ' Calibration type 1 reads the row after the given 0-based index, counted
                        ' as 1-based. For example, index 2 gives instance 3, which is row 2. An
                        ' index of -1 gives 0, which is raised to 1.
                        If IsACalibration And CalibrationType = 1 Then
                            instanceToBeRead = indiceCalibrazioneAssolutoSenzaFiltratura0Based + 1
                            If instanceToBeRead < 1 Then instanceToBeRead = 1
                        Else
                            instanceToBeRead = 1
                        End If
                        Dim IsMemoryMapMultiIndex As Boolean = False
                        BRISATIXDbClassLibrary.ZenbeDor.ValidazioneCounterMemoryMap(Local_database, IsMemoryMapMultiIndex)
                        If IsACalibration Then
                            ' Calibration rows are matched by ID alone; all other data also needs
                            ' ToDeviceVia = 2.
                            A_LocalDB_MemoryMap_rows = A_LocalDB_MemoryMap.Select("ID='" + Extension_withoutdot + "'")
                        Else
                            A_LocalDB_MemoryMap_rows = A_LocalDB_MemoryMap.Select("ID='" + Extension_withoutdot + "' AND ToDeviceVia=" + Str(CByte(2)))
                        End If
                        ' This also covers the case of no matching rows, because instanceToBeRead
                        ' is at least 1.
                        If A_LocalDB_MemoryMap_rows.Length < instanceToBeRead Then
                            errorList.Add("MemoryMap has no records related to the extension: " + Extension_withoutdot)
                            If Not silent Then Filtered_Gestione_MsgBox(ownerform, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 192, New String() {" ID=" + Extension_withoutdot})
                        Else
                            ' instanceToBeRead is 1-based, so 1 is subtracted to index the row
                            ' array.
                            FlashCodeStart = A_LocalDB_MemoryMap_rows(instanceToBeRead - 1)("FlashCodeStart")
                            FlashCodeSize = A_LocalDB_MemoryMap_rows(instanceToBeRead - 1)("FlashCodeSize")
                            If silent Then
                                startSerialNumber = SerialNumber_DaEsterno
                                finalSerialNumber = SerialNumber_DaEsterno
                            Else
                                ' A serial number is asked for when there is no forced name, when
                                ' one is requested, or when there is no data. Otherwise both
                                ' serials are 0.
                                If NomeFinaleImposto = "" Or SerialRequest Or GenericHybridData.Buffer.Length = 0 Then
                                    Dim EmptyParams() As String = New String() {}
                                    If GenericHybridData.Buffer.Length > 0 Then
                                        ' With data present, the start serial is asked for once.
                                        ' The prompt only allows digits and defaults to the last
                                        ' start used.
                                        Deviceid_string = Filtered_Gestione_InputBox(ownerform, _applicationMenu, _commonMenu, LanguageCode, ERRORE_Indirizzo_di_scrittura_fuori_limiti, EmptyParams, Trim(Str(LastSerialNumberStart)), "0123456789", InputCancelled, False)
                                    Else
                                        ' With no data, the default restarts at 1, and the prompt
                                        ' repeats until the text parses to a number of at least 1.
                                        ' Cancelling returns at once.
                                        LastSerialNumberStart = 1
                                        Dim device_id2 As Integer = 0
                                        Do
                                            Deviceid_string = Filtered_Gestione_InputBox(ownerform, _applicationMenu, _commonMenu, LanguageCode, ERRORE_Time_Out_Nessun_Checksum_ricevuto, EmptyParams, Trim(Str(LastSerialNumberStart)), "0123456789", InputCancelled, False)
                                            If InputCancelled Then Return Risultato
                                            If Not Integer.TryParse(Deviceid_string, device_id2) Then
                                                device_id2 = 0
                                            End If
                                        Loop Until device_id2 >= 1
                                    End If
                                    If InputCancelled Then Return Risultato
                                    startSerialNumber = CInt(Val(Deviceid_string))
                                    ' Stored so that the next call offers this value as its
                                    ' default.
                                    LastSerialNumberStart = startSerialNumber
                                    If startSerialNumber > 0 And GenericHybridData.Buffer.Length > 0 Then
                                        ' With data present, the end serial defaults to the start
                                        ' and is asked for again until it is not below the start.
                                        ' For example, with start 5, entering 3 shows the prompt
                                        ' again, and entering 8 gives the range 5 to 8.
                                        Do
                                            Dim EmptyParams2() As String = New String() {}
                                            Deviceid_string = Filtered_Gestione_InputBox(ownerform, _applicationMenu, _commonMenu, LanguageCode, ERRORE_Scrittura_dati_fallita, EmptyParams2, Trim(Str(startSerialNumber)), "0123456789", InputCancelled, False)
                                            If InputCancelled Then Return Risultato
                                        Loop While Val(Deviceid_string) < startSerialNumber
                                        finalSerialNumber = CInt(Val(Deviceid_string))
                                    Else
                                        finalSerialNumber = startSerialNumber
                                    End If
                                Else
                                    startSerialNumber = 0 'non impone un seriale di partenza diverso dal filename
                                    finalSerialNumber = 0
                                End If
                            End If

                            ' The error text and any message box for a generator failure come from
                            ' ChiamaBinGen. This method only maps its result to BinGenError.
                            If ChiamaBinGen(_remoteAgent, ownerform, serial_string, AppID, ProtocolType, KernelID, BitRate_Kernel, BitRate_App, FrameDelay, EcuInfo, FlashCodeStart, FlashCodeSize, GenericHybridData, startSerialNumber, finalSerialNumber, Protetto, errorList, CRP_output_is_ignored, CptHdrOutputBuffer, "", silent) Then
                                ' The final extension follows what the generator reports (cpt or
                                ' hdr), not FileType from the dialog; a name that already has that
                                ' extension keeps it as it was given (.HDR stays .HDR).
                                ' NomeFinaleImposto returns the full final name.
                                If Protetto Then
                                    ' Protetto is the generator's own report of a protected
                                    ' output. An extension other than CPT or HDR is replaced, so
                                    ' "name.bin" becomes "name.cpt" or "name.hdr".
                                    If UCase(System.IO.Path.GetExtension(NomeFile_senzaEstensione)) <> ".CPT" Then NomeFile_senzaEstensione = System.IO.Path.ChangeExtension(NomeFile_senzaEstensione, "cpt")
                                Else
                                    If UCase(System.IO.Path.GetExtension(NomeFile_senzaEstensione)) <> ".HDR" Then NomeFile_senzaEstensione = System.IO.Path.ChangeExtension(NomeFile_senzaEstensione, "hdr")
                                End If
                                NomeFinaleImposto = NomeFile_senzaEstensione
                                Risultato = MEMORYINTERFACEERRORS_enum.NoError
                            Else
                                Risultato = MEMORYINTERFACEERRORS_enum.BinGenError
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return Risultato

    End Function
    ''' <summary>
    ''' Packs the generator parameters into a fixed order, runs RunBinaryGenerator on a copy of the
    ''' hybrid data, and turns its Short result into True or False. Failures are added to errorList,
    ''' and a message is shown unless silent is set. On failure CptHrdOutputBuffer is emptied and
    ''' Protetto is cleared. On success Protetto is True only when the generator reported
    ''' kernel_used = 1.
    ''' </summary>
    Public Function ChiamaBinGen(ByVal MyRemotable32AgentInterfaceObj As Remotable32AgentInterface.IRemotable32AgentInterface, ByVal owner As Form, ByVal devicename As String, ByVal appid As Integer, ByVal ProtocolType As Byte, ByVal KernelID As Integer, ByVal BitRate_Kernel As Integer, ByVal BitRate_App As Integer, ByVal FrameDelay As Integer, ByVal EcuInfo As String, ByVal FlashCodeStart As Integer, ByVal FlashCodeSize As Integer, ByRef GenericHybridData As HybridData, ByVal SerialNumberStart As Integer, ByVal SerialNumberEnd As Integer, ByRef Protetto As Boolean, ByRef errorList As List(Of String), ByVal CRP_output_is_ignored As Integer, ByRef CptHrdOutputBuffer As Byte(), Optional ByVal ForcedIP As String = "", Optional ByVal silent As Boolean = False) As Boolean
        Dim Risultato As Boolean = False
        Dim Risultato_Binario As Short
        ' The indexes 0 to 13 are the positions the generator reads. RunBinaryGenerator extends
        ' the array with indexes 14 to 20, so this order must match on both sides.
        Dim IntArray(13) As Integer
        Dim kernel_used As Byte


        IntArray(0) = appid
        IntArray(1) = ProtocolType
        IntArray(2) = KernelID
        IntArray(3) = BitRate_Kernel
        IntArray(4) = FrameDelay
        IntArray(5) = FlashCodeSize
        IntArray(6) = FlashCodeStart
        IntArray(7) = SerialNumberStart
        IntArray(8) = SerialNumberEnd
        ' The CAN identifiers come from the device registry entry for devicename, not from the
        ' database tables that Salva_NK reads.
        IntArray(9) = DeviceRegistry.DevIDVAR(devicename).DB_AskBaseCANId_Application
        IntArray(10) = DeviceRegistry.DevIDVAR(devicename).DB_AnswerBaseCANId_Application
        IntArray(11) = DeviceRegistry.DevIDVAR(devicename).DB_AskBaseCANId_Kernel
        IntArray(12) = DeviceRegistry.DevIDVAR(devicename).DB_AnswerBaseCANId_Kernel
        IntArray(13) = CRP_output_is_ignored

        ' 128 is the value kernel_used keeps if the generator does not write it, and 128 is not 1,
        ' so the output then counts as unprotected.
        kernel_used = 128

        ' The generator works on a new HybridData made from the same buffer, and that object is
        ' disposed as soon as the call returns.
        Using myHybridData As HybridData = New HybridData(GenericHybridData.Buffer)
            Risultato_Binario = RunBinaryGenerator(devicename, myHybridData, IntArray, EcuInfo, CptHrdOutputBuffer, kernel_used, errorList)
        End Using


        ' -1 is the code RunBinaryGenerator uses for its own failures: an exception, an empty
        ' in-memory output, or a missing output file. It has no text from the DLL, so a generic
        ' entry is added.
        If Risultato_Binario = -1 Then
            errorList.Add("'binaryGenerator*' was unable to generate the output file. Error: unknown")
            Array.Resize(CptHrdOutputBuffer, 0)
            Protetto = False
            Risultato = False
            If Not silent Then
                ' The message index is 200 plus the result, so -1 shows message 199.
                Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, CShort(200 + Risultato_Binario), Nothing)
            End If
        Else
            If (Risultato_Binario = 0) Then
                Protetto = (kernel_used = 1)
                Risultato = True
            Else
                Array.Resize(CptHrdOutputBuffer, 0)
                Protetto = False
                Risultato = False
                ' The DLL writes into a string that already holds 256 characters, and the same
                ' length is passed as its limit. Trailing padding may stay in the text that is
                ' logged.
                Dim errorDescription As String = Space(256)
                BinaryGeneratorNative.BinaryGeneratorInterop.BinaryGeneratorGetErrorMsg(Risultato_Binario, errorDescription, 256)
                errorList.Add("'binaryGenerator*' was unable to generate the output file. Error: " & errorDescription)
                If Not silent Then
                    Filtered_Gestione_MsgBox(owner, errorDescription, MsgBoxStyle.Exclamation, ApplicationResources.Host.ProgramInfoSource.Info.Title)
                End If
            End If
        End If

        Return Risultato

    End Function

    ''' <summary>
    ''' Returns 0 on success and copies the generated bytes into DataOutputBuffer. salvatoProtetto
    ''' receives the generator's protection flag. It uses the in-memory V4 export when it exists and
    ''' there is data. Otherwise it goes through a temporary file using the newest file-based
    ''' export. Any exception is logged and returned as -1.
    ''' </summary>
    Private Function RunBinaryGenerator(ByVal deviceName As String, ByVal sourceData As HybridData, ByVal parameters As Integer(), ByVal ecuInfo As String, ByRef DataOutputBuffer() As Byte, ByRef salvatoProtetto As Byte, ByRef errorList As List(Of String)) As Short
        Dim Hybridoutputfilename As String
        Dim Hybridoutputfilename_ptr As IntPtr
        Dim Hybridoutputfilename_str As String
        Dim temp_path As String
        Dim ris As IntPtr
        Dim Risultato_Binario As Short = 0


        ' Grows the array to 21 elements (indexes 0 to 20), keeping the 14 values from
        ' ChiamaBinGen. parameters.Length then tells the newer exports how many values follow.
        ReDim Preserve parameters(20)

        ' Indexes 14 and 15 hold 1 or 0 for extended CAN identifiers on the application and the
        ' kernel line.
        If DeviceRegistry.DevIDVAR(deviceName).App_Extended_CAN_Id_Flag Then
            parameters(14) = 1
        Else
            parameters(14) = 0
        End If

        If DeviceRegistry.DevIDVAR(deviceName).Kernel_Extended_CAN_Id_Flag Then
            parameters(15) = 1
        Else
            parameters(15) = 0
        End If

        parameters(16) = DeviceRegistry.DevIDVAR(deviceName).BitRate_Application

        ' On a CAN FD line the data-phase bit rate goes in index 17, or 18 for the kernel. On any
        ' other line the nominal bit rate is repeated there.
        If LandaVik.LorneNex.CommunicationLineTypeHelper.FromStringToCode(DeviceRegistry.DevIDVAR(deviceName).LineString_Application) = LandaVik.LorneNex.CommunicationLineType.ISO_CAN_FD_LINE_CODE Then
            parameters(17) = DeviceRegistry.DevIDVAR(deviceName).DataBitRate_Application
        Else
            parameters(17) = DeviceRegistry.DevIDVAR(deviceName).BitRate_Application
        End If

        If LandaVik.LorneNex.CommunicationLineTypeHelper.FromStringToCode(DeviceRegistry.DevIDVAR(deviceName).LineString_Kernel) = LandaVik.LorneNex.CommunicationLineType.ISO_CAN_FD_LINE_CODE Then
            parameters(18) = DeviceRegistry.DevIDVAR(deviceName).DataBitRate_Kernel
        Else
            parameters(18) = DeviceRegistry.DevIDVAR(deviceName).BitRate_Kernel
        End If

        ' Indexes 19 and 20 hold the numeric line-type codes for the application and the kernel.
        parameters(19) = LandaVik.LorneNex.CommunicationLineTypeHelper.FromStringToCode(DeviceRegistry.DevIDVAR(deviceName).LineString_Application)
        parameters(20) = LandaVik.LorneNex.CommunicationLineTypeHelper.FromStringToCode(DeviceRegistry.DevIDVAR(deviceName).LineString_Kernel)

        ' Works on a copy, so the generator never gets the caller's buffer.
        Dim binarywriter As Byte() = New Byte() {}
        Array.Resize(binarywriter, sourceData.Buffer.Length)
        Array.Copy(sourceData.Buffer, binarywriter, sourceData.Buffer.Length)


        Try
            ' An empty buffer takes the file-based path even when V4 exists, because
            ' binarywriter(0) needs at least one element.
            If DllFunctionChecker.FunctionExists_in_32bit_DLL("bingen.dll", "binaryGeneratorBufferV4") And binarywriter.Length > 0 Then
                Dim DataOutputBuffer_Length As Integer = 0
                Dim DataOutputBuffer_pointer As IntPtr = IntPtr.Zero
                ' parameters(0) and binarywriter(0) are passed as the first elements of their
                ' arrays, with their lengths given separately. The output comes back as an
                ' unmanaged pointer and a byte count.
                Risultato_Binario = BinaryGeneratorNative.BinaryGeneratorInterop.binaryGeneratorBufferV4(parameters.Length, parameters(0), ecuInfo, binarywriter(0), binarywriter.Length, DataOutputBuffer_pointer, DataOutputBuffer_Length, salvatoProtetto)
                ' A success result with no output is turned into -1 so that it is not treated as a
                ' valid empty file. A non-zero result is kept as it is.
                If DataOutputBuffer_Length <= 0 Or DataOutputBuffer_pointer = IntPtr.Zero Then
                    If Risultato_Binario = 0 Then
                        Risultato_Binario = -1
                    End If
                End If
                If Risultato_Binario = 0 Then
                    ' The unmanaged bytes are copied into a managed array of exactly
                    ' DataOutputBuffer_Length bytes, and that array is then copied into the ByRef
                    ' output.
                    Dim tmpArray(DataOutputBuffer_Length - 1) As Byte
                    Marshal.Copy(DataOutputBuffer_pointer, tmpArray, 0, DataOutputBuffer_Length)
                    Array.Resize(DataOutputBuffer, DataOutputBuffer_Length)
                    Array.Copy(tmpArray, DataOutputBuffer, DataOutputBuffer_Length)
                End If
            Else

                Dim myBinaryWriterFileBuffer As Byte() = New Byte() {}


                ' File-based fallback. The newest export present is tried first. If none of the
                ' four exists, or the output file is missing, the result becomes -1 and
                ' ChiamaBinGen reports it as the generic "unknown" error.
                Using HB As New HybridData(binarywriter) 'file sorgente

                    ' The Unicode exports take the source file name as a pointer, and the older
                    ' exports take it as a string. Both forms are prepared.
                    Hybridoutputfilename_ptr = ECTSCLibrary.StringUtilities.GetStringAddress(HB.Filename(False, ""))
                    Hybridoutputfilename_str = HB.Filename(False, "")

                    temp_path = System.IO.Path.GetTempPath

                    ' The output goes to a new randomly named .hdr file in the temp folder. It is
                    ' read back and deleted after a successful run.
                    Hybridoutputfilename = System.IO.Path.Combine(temp_path, System.IO.Path.GetRandomFileName())
                    Hybridoutputfilename = System.IO.Path.ChangeExtension(Hybridoutputfilename, "hdr")

                    ris = ECTSCLibrary.StringUtilities.GetStringAddress(Hybridoutputfilename)

                    Dim outfilenameStr As String = Hybridoutputfilename


                    If DllFunctionChecker.FunctionExists_in_32bit_DLL("bingen.dll", "binaryGeneratorUnicodeV2") Then
                        Risultato_Binario = BinaryGeneratorNative.BinaryGeneratorInterop.binaryGeneratorUnicodeV2(parameters.Length, parameters(0), ecuInfo, Hybridoutputfilename_ptr, ris, salvatoProtetto)
                    ElseIf DllFunctionChecker.FunctionExists_in_32bit_DLL("bingen.dll", "binaryGeneratorUnicode") Then
                        Risultato_Binario = BinaryGeneratorNative.BinaryGeneratorInterop.binaryGeneratorUnicode(parameters.Length, parameters(0), ecuInfo, Hybridoutputfilename_ptr, ris, salvatoProtetto)
                    ElseIf DllFunctionChecker.FunctionExists_in_32bit_DLL("bingen.dll", "binaryGeneratorV2") Then
                        ' The two exports without Unicode receive the file names as strings. The
                        ' earliest export also takes no parameter count.
                        Risultato_Binario = BinaryGeneratorNative.BinaryGeneratorInterop.binaryGeneratorV2(parameters.Length, parameters(0), ecuInfo, Hybridoutputfilename_str, outfilenameStr, salvatoProtetto)
                    ElseIf DllFunctionChecker.FunctionExists_in_32bit_DLL("bingen.dll", "binaryGenerator") Then
                        Risultato_Binario = BinaryGeneratorNative.BinaryGeneratorInterop.binaryGenerator(parameters(0), ecuInfo, Hybridoutputfilename_str, outfilenameStr, salvatoProtetto)
                    End If

                    ' The file is read only when the generator reports success. If it failed, the
                    ' temp file is left in place and nothing is copied.
                    If Risultato_Binario = 0 AndAlso System.IO.File.Exists(Hybridoutputfilename) Then
                        myBinaryWriterFileBuffer = System.IO.File.ReadAllBytes(Hybridoutputfilename)
                        LandaVik.FileModule.SafeKill(Hybridoutputfilename)
                    ElseIf Risultato_Binario = 0 Then
                        Risultato_Binario = -1
                    End If
                End Using

                If Risultato_Binario = 0 Then

                    Array.Resize(DataOutputBuffer, myBinaryWriterFileBuffer.Length)
                    Array.Copy(myBinaryWriterFileBuffer, DataOutputBuffer, myBinaryWriterFileBuffer.Length)

                End If
            End If

        Catch ex As Exception
            ' The exception text is logged, and -1 makes ChiamaBinGen add its generic error as
            ' well.
            errorList.Add("An error occurred while calling the function 'binaryGenerator': " & ex.Message)
            Risultato_Binario = -1
        End Try


        Return Risultato_Binario
    End Function

    ''' <summary>
    ''' Returns True only when both registry values exist and a window with that class and name is
    ''' found and valid.
    ''' </summary>
    Public Function PseudoProgrammerIsRunning() As Boolean
        Dim risul As Boolean = False
        Dim PseudoProgramClass As String = LandaVik.RegistryUtilityModule.GetPseudoProgrammerRegistryValue("Class")
        Dim PseudoProgramWin As String = LandaVik.RegistryUtilityModule.GetPseudoProgrammerRegistryValue("WinName")
        ' The window lookup runs only after both registry values have been checked against
        ' Nothing.
        If (PseudoProgramClass IsNot Nothing) And (PseudoProgramWin IsNot Nothing) AndAlso _
                IsWindow(ProcessAndWindowModule.GetWindowHandleFromWindowName(PseudoProgramClass, PseudoProgramWin)) = 1 Then
            risul = True
        End If
        Return risul
    End Function

    ''' <summary>
    ''' Starts the program that receives the data to program and returns its status. It starts the
    ''' pseudo-programmer registered in the registry when ExternalApplicationIsPseudoprogrammer is
    ''' set, and the configured external application otherwise. Codes 10310 and 10314 mark a missing
    ''' executable setting and a protocol or version that is not supported. The external application
    ''' returns 0, or 100000 plus its exit code.
    ''' </summary>
    Public Function LanciaPseudoProgrammerOAltraAppicazioneEsternaConfigurataNelDevice(ByVal owner As Form, ByRef DataToBeProgrammed_Hybrid As HybridData, ByVal DataToBeProgrammed_forcedExtension As String, ByVal enviro() As KeyValue, ByVal Programmer_id As Integer, ByVal ProtocolType As Integer, ByVal ForcedIP As String, ByVal silent As Boolean) As Integer
        Dim LastProgrammerExecReturnValue As Integer
        ' 10300 is returned whenever nothing is started. That happens when the pseudo-programmer
        ' window is already open, its file does not exist, or no external application is
        ' configured.
        Dim Risultato As Integer = 10300
        If ExternalApplicationIsPseudoprogrammer Then
            Dim PseudoProgramClass As String = LandaVik.RegistryUtilityModule.GetPseudoProgrammerRegistryValue("Class")
            Dim PseudoProgramWin As String = LandaVik.RegistryUtilityModule.GetPseudoProgrammerRegistryValue("WinName")
            Dim PseudoProgramFILE As String = LandaVik.RegistryUtilityModule.GetPseudoProgrammerRegistryValue("FileName")
            Dim PseudoProgramVER As LandaVik.VersionModule.BRISATIXVersion = New LandaVik.VersionModule.BRISATIXVersion
            Dim IsVersionAtLeastSixGo As Boolean = False

            ' IsVersionAtLeastSixGo is filled by ParseVersion and later blocks launches whose
            ' protocol is not 1.
            PseudoProgramVER = ParseVersion(LandaVik.RegistryUtilityModule.GetPseudoProgrammerRegistryValue("Version"), IsVersionAtLeastSixGo)
            Dim UnoSeiTre As LandaVik.VersionModule.BRISATIXVersion

            If PseudoProgramFILE = "" Then
                If Not silent Then
                    Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 195, Nothing)
                End If
                Risultato = 10310
                Return Risultato
            End If

            ' The program starts only when its window is not already open and its executable file
            ' exists.
            If IsWindow(ProcessAndWindowModule.GetWindowHandleFromWindowName(PseudoProgramClass, PseudoProgramWin)) <> 1 AndAlso System.IO.File.Exists(PseudoProgramFILE) Then
                Dim SeiTre As New LandaVik.VersionModule.BRISATIXVersion With {.Major = 0, .Minor = 6, .Build = 6, .Revision = 4}
                Dim UseExt As Boolean = False
                Dim ExtForced As String = ""
                If LandaVik.VersionModule.VersioneMaggioreOUguale_COMPLETA(PseudoProgramVER, SeiTre) Then
                    UseExt = True
                End If
                If DataToBeProgrammed_forcedExtension <> "" Then
                    ExtForced = DataToBeProgrammed_forcedExtension
                End If
                Dim binaryFileName As String = DataToBeProgrammed_Hybrid.Filename(UseExt, ExtForced)
                Dim ProgramIP As String = LandaVik.RegistryUtilityModule.CaricaIPClientDaRegistro(ForcedIP)
                Dim params As String = ""
                ' A loopback address adds nothing to the command line, and any other IP is
                ' appended after a space.
                If ProgramIP <> "127.0.0.1" Then params = " " + ProgramIP
                ' With no environment entries, everything goes on the command line. With entries,
                ' they are written to an ini file, and only that file's path is passed.
                If enviro.Length = 0 Then
                    ' Protocol 1 only needs the quoted file name and the optional IP.
                    If ProtocolType = 1 Then
                        Dim cmdline As String = LandaVik.StringModule.Virgolette() & binaryFileName & LandaVik.StringModule.Virgolette() & params
                        Risultato = ProgramExecProcess(PseudoProgramFILE, cmdline)
                    Else
                        If IsVersionAtLeastSixGo Then
                            If Not silent Then
                                Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 193, Nothing)
                            End If
                            Risultato = 10314
                            Return Risultato
                        Else
                            UnoSeiTre = New LandaVik.VersionModule.BRISATIXVersion With {.Major = 0, .Minor = 5, .Build = 12, .Revision = 0}
                            If LandaVik.VersionModule.VersioneMaggioreOUguale_COMPLETA(PseudoProgramVER, UnoSeiTre) Then
                                Dim temp_kline As String = ""
                                temp_kline = "-f" & LandaVik.StringModule.Virgolette() & binaryFileName & LandaVik.StringModule.Virgolette() & _
                                    " -ip" & ProgramIP & " -t" & Trim(CStr(ProtocolType)) & " -i" & LandaVik.StringModule.Virgolette() & "ELVENO Technology Communication Server TCP/IP" & LandaVik.StringModule.Virgolette() & " -u -l" & Lingua_abbreviata(CommErrorCode)
                                Risultato = ProgramExecProcess(PseudoProgramFILE, temp_kline)
                            Else
                                If Not silent Then
                                    Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 197, Nothing)
                                End If
                                Risultato = 10314
                                Return Risultato
                            End If
                        End If
                    End If
                Else
                    ' enviro is passed ByVal, so this ReDim makes a new local array. The caller's
                    ' array does not get the BINFILENAME entry.
                    ReDim Preserve enviro(UBound(enviro) + 1)
                    enviro(UBound(enviro)).Key = "BINFILENAME"
                    enviro(UBound(enviro)).Value = binaryFileName
                    ' Removes the doubled separator produced when the temp directory already ends
                    ' with a backslash.
                    Dim psenv_file As String = Replace(LandaVik.FileModule.GetTemporaryDirectory() & "\psenv.ini", "\\", "\")
                    Dim ps_Channel_handle2 As Integer = FreeFile()
                    FileOpen(ps_Channel_handle2, psenv_file, OpenMode.Output, OpenAccess.Default, OpenShare.Default)
                    Dim tipoprogrammatore As String
                    ' The ini section name depends on Programmer_id: 1 and 20 have their own
                    ' names, and any other value gets UNKNOWN.
                    Select Case Programmer_id
                        Case 1
                            tipoprogrammatore = "BRISATIX"
                        Case 20
                            tipoprogrammatore = "EFINET"
                        Case Else
                            tipoprogrammatore = "UNKNOWN"
                    End Select

                    PrintLine(ps_Channel_handle2, "[" & tipoprogrammatore & "]")
                    For Each kv As KeyValue In enviro
                        Dim tmp_str As String = kv.Key & "=" & kv.Value
                        PrintLine(ps_Channel_handle2, tmp_str)
                    Next
                    FileClose(ps_Channel_handle2)
                    ' The pseudo-programmer reads its environment from the ini file named after
                    ' -e.
                    Dim cmdline As String = "-e" & LandaVik.StringModule.Virgolette() & psenv_file & LandaVik.StringModule.Virgolette()
                    Risultato = ProgramExecProcess(PseudoProgramFILE, cmdline)

                End If
            End If
        Else
            ' The replacements are made on a local copy, so the field keeps its placeholders
            ' and each call uses the current language and file name.
            Dim extParams As String
            ' Replaces {l} with the language code and {s} with the data file name. A null
            ' parameter string gives empty arguments.
            If ExternalApplication_Parameters IsNot Nothing Then
                extParams = Replace(ExternalApplication_Parameters, "{l}", Lingua_abbreviata(CommErrorCode))
                extParams = Replace(extParams, "{s}", DataToBeProgrammed_Hybrid.Filename(False, ""))
            Else
                extParams = ""
            End If
            If ExternalApplication IsNot Nothing Then
                LastProgrammerExecReturnValue = ProgramExecProcess(ExternalApplication, extParams)
                If ExternalApplication_PositiveResults.Contains(LastProgrammerExecReturnValue) Then
                    Risultato = 0
                Else
                    ' An exit code not in the list of successful results is offset, so exit code 3
                    ' gives 100003. This keeps it apart from the 103xx codes above.
                    Risultato = 100000 + LastProgrammerExecReturnValue
                End If
            End If

        End If
        Return Risultato
    End Function

End Class
End Namespace
