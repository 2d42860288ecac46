' Sends calibration data and firmware images from the PC to an ECU. OmniCalibration reads the
' target device description, and an auxiliary one when its file name is given, then picks the
' memory-map row at the caller's index. From that row's ToDeviceVia it either launches a
' pseudoprogrammer or external application, hands a main calibration to
' TrasmissioneCalibrazionePrincipale, or writes LRN/ECF maps with SendMapFromPCToECU;
' NotifySomethingAboutCalibration then posts a WM_COPYDATA notice to a message-manager window.
' Client_SendFirmwareAndMapFromPCToECU drives a progress form through the handshake loops,
' optional length packets, data transmission and checksum wait, and collects errors in status
' arrays shared with its helpers. The ExternalApplication fields and ProgrammingForm are instance
' state that this code writes and that keeps its value between calls.
Imports System.IO


Namespace TalvaLor
Partial Public Class Programming
    Implements IDisposable



    Public Function OmniCalibration(ByVal owner As System.Windows.Forms.Form, ByVal MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal MyRemotable32AgentInterfaceObj As Remotable32AgentInterface.IRemotable32AgentInterface, ByVal AlterParameter As LandaVik.LorneNex.AlterDeviceEnum, ByVal silent As Boolean, ByRef CalibrationHybridData As GallaNor.HybridData, ByVal NomeCompletoFileCalibrazioneOriginale As String, ByVal CategoriaCalibrazione As LandaVik.LorneNex.SoftwareCategory, ByVal AbsoluteNotFilteredMemoryMapCalibration0BasedIndex As Integer, ByVal NomeCompletoFileDeviceTarget As String, ByVal NomeCompletoFileDeviceAux As String, ByVal CodiceInterfacciaCan As Integer, ByVal PROGRAMMER_ID As Integer, ByVal ForcedIP As String, ByVal SerialeECU As String, ByVal CRP_output_is_ignored As Integer, ByVal istruzioni() As Instruction, ByVal enviro() As GallaNor.CommonModuleAC.KeyValue, ByRef TestIdDeviceModificato As Boolean, ByRef NuovoValoreTestIddevice As Boolean) As Integer

        ' Result returned when no branch below assigns one, for example when the target device
        ' description cannot be read, or the DT48V_BOOT row's dataset has no PrgProgrammerHeader
        ' table.
        Dim AAA_temp1 As Integer = 10406
        ' Dummy1 to Dummy4 are passed to the calls below and never read afterwards.
        Dim Dummy1 As Boolean
        Dim Dummy2 As Boolean
        Dim Dummy3 As Boolean
        Dim Dummy4 As Boolean

        Dim _Tabelle_Database_impostazioni As New DataSet
        Dim NomeDB_impostazioni As Boolean = False
        Dim VariazioneCategoria As Boolean = False
        Dim _Tabelle_Database_impostazioni_Aux As New DataSet
        Dim NomeDB_impostazioni_Aux As Boolean
        Dim VariazioneCategoria_Aux As Boolean

        Dim MemoryMapDataSource As DataTable

        Dim DatabaseNameAux As String = ""
        ' The auxiliary device is read only when its file name is non-empty; otherwise
        ' DatabaseNameAux stays empty when it reaches TrasmissioneCalibrazionePrincipale.
        If NomeCompletoFileDeviceAux <> "" Then
            If _devicesXml.MyRead_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, 1, AlterParameter, _Tabelle_Database_impostazioni_Aux, NomeCompletoFileDeviceAux, _
                                       Dummy1, NomeDB_impostazioni_Aux, VariazioneCategoria_Aux) Then
                Call DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MyRemotable32AgentInterfaceObj, _devicesXml, Me._communication, Me.DeviceList, False, Dummy2, False, False, _Tabelle_Database_impostazioni_Aux, NomeDB_impostazioni_Aux, NomeCompletoFileDeviceAux, DatabaseNameAux)
            End If
        End If

        ' All transfer work depends on this read succeeding; on failure control falls through to
        ' the notification and returns 10406.
        If _devicesXml.MyRead_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, 1, AlterParameter, _Tabelle_Database_impostazioni, NomeCompletoFileDeviceTarget, _
                                   Dummy1, NomeDB_impostazioni, VariazioneCategoria) Then
            GallaNor.MessageModule.SendDebugMessage(6, "Mem tab readxml")
            Dim targetDatabaseNameAux As String = ""
            Call DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MyRemotable32AgentInterfaceObj, _devicesXml, Me._communication, Me.DeviceList, False, Dummy3, False, False, _Tabelle_Database_impostazioni, NomeDB_impostazioni, NomeCompletoFileDeviceTarget, targetDatabaseNameAux)
            Dim CpVersion As Integer = Me._communication.DevIDVAR(targetDatabaseNameAux).CpVersion

            MemoryMapDataSource = _Tabelle_Database_impostazioni.Tables("MemoryMap")
            ' Only the Calibration, Lrn and Ecf categories are accepted. Any other returns 10016
            ' immediately and skips the notification sent at the end.
            Select Case CategoriaCalibrazione
                Case LandaVik.LorneNex.SoftwareCategory.Calibration
                    Replace(".TAB", ".", "")
                Case LandaVik.LorneNex.SoftwareCategory.Lrn
                    Replace(".LRN", ".", "")
                Case LandaVik.LorneNex.SoftwareCategory.Ecf
                    Replace(".ECF", ".", "")
                Case Else
                    Return 10016
            End Select

            Dim FilterArray As DataRow()
            FilterArray = New DataRow() {}
            ' FilterArray receives the memory-map rows for this category, and the caller's 0-based
            ' index counts into this filtered list.
            Call _devicesXml.RicavaInsiemi_download_upload_editable_exportable(_Tabelle_Database_impostazioni.Tables("MemoryMap"), CategoriaCalibrazione, "", FilterArray, Nothing)
            ' With 3 matching rows, indexes 0 to 2 are valid and index 3 returns 10013.
            If FilterArray.Length <= AbsoluteNotFilteredMemoryMapCalibration0BasedIndex Then
                Return 10013
            End If
            Dim CurrentMemoryrow As DataRow = FilterArray(AbsoluteNotFilteredMemoryMapCalibration0BasedIndex)
            Dim suffix As String
            ' When the table has the permanent-write columns, every column read below (start
            ' address, size, page size, byte delay) takes the "_PermanentWrite" variant.
            If CurrentMemoryrow.Table.Columns.Contains("XA_AMMStartAddress_PermanentWrite") Then
                suffix = "_PermanentWrite"
            Else
                suffix = ""
            End If

            ' ToDeviceVia selects the transport. Values other than DT48V_BOOT and EXE_PROGRAMMER
            ' use the direct communication path.
            Select Case CInt(CurrentMemoryrow("ToDeviceVia"))

                Case CInt(ECTDbClassLibrary.JalvaNo.ChannelKind.E.DT48V_BOOT)

                    ' Nothing happens in this branch unless the device dataset has a
                    ' PrgProgrammerHeader table, and the result then stays 10406.
                    If _Tabelle_Database_impostazioni.Tables.Contains("PrgProgrammerHeader") Then
                        'Pseudoprogrammer

                        ExternalApplicationIsPseudoprogrammer = True
                        ' A non-empty ExtApp_FileName replaces the registered pseudoprogrammer
                        ' with that application. In its parameters, {d} becomes the full target
                        ' device file path.
                        If MemoryMapDataSource.Columns.Contains("ExtApp_FileName") Then
                            If LandaVik.StringModule.StringaNonNull(CurrentMemoryrow, "ExtApp_FileName") <> "" Then
                                ExternalApplication = GallaNor.BriraLix.TranslatedFileName(CStr(CurrentMemoryrow("ExtApp_FileName")))
                                ExternalApplication_Parameters = LandaVik.StringModule.StringaNonNull(CurrentMemoryrow, "ExtApp_Parameters")
                                ExternalApplication_Parameters = Replace(ExternalApplication_Parameters, "{d}", NomeCompletoFileDeviceTarget)

                                ExternalApplicationIsPseudoprogrammer = False

                            End If
                        End If

                        Dim PseudoProgrammerOK As Boolean = False
                        ' The registered pseudoprogrammer needs a FileName registry value and no
                        ' running instance. An external application only needs to exist on disk.
                        If ExternalApplicationIsPseudoprogrammer Then
                            If LandaVik.RegistryUtilityModule.GetPseudoProgrammerRegistryValue("FileName") = "" Then
                                If Not silent Then
                                    Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 195, Nothing)
                                End If
                                ' Each failed check shows its message only when not silent, but
                                ' always sets its own result code: 10310, 10311 or 10313.
                                AAA_temp1 = 10310 'pseudo programmer not selected
                            ElseIf PseudoProgrammerIsRunning() Then
                                If Not silent Then
                                    Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 194, Nothing)
                                End If
                                AAA_temp1 = 10311   'another pseudoprogrammer instance is running
                            Else
                                PseudoProgrammerOK = True
                            End If
                        Else
                            If File.Exists(ExternalApplication) Then
                                PseudoProgrammerOK = True
                            Else
                                If Not silent Then
                                    Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 196, New String() {ExternalApplication})
                                End If
                                AAA_temp1 = 10313   'pseudo programmer not found
                            End If
                        End If

                        If PseudoProgrammerOK Then
                            Dim PseudoPrg_as_bytes As Byte() = New Byte() {}
                            ' The calibration is first saved to a temporary file. Collapsing
                            ' doubled backslashes handles a temporary directory that already ends
                            ' with one.
                            Dim timestamp_file_pseudoprogrammer As String = String.Format("{0}\tmp.xxx", LandaVik.FileModule.GetTemporaryDirectory())
                            LandaVik.StringModule.SostituisciStringa(timestamp_file_pseudoprogrammer, "\\", "\")

                            Dim ExtraArgs As New List(Of String)

                            ' Produces the bytes to hand to the launched program in
                            ' PseudoPrg_as_bytes. Launching happens only if this returns 0.
                            AAA_temp1 = Gestione_frmTrasTable_SAVE_MAP_NK(owner, LandaVik.StringModule.StringToInt32(SerialeECU), _Tabelle_Database_impostazioni, NomeDB_impostazioni, NomeCompletoFileDeviceTarget, CalibrationHybridData, CategoriaCalibrazione, _
                                             AbsoluteNotFilteredMemoryMapCalibration0BasedIndex, PseudoPrg_as_bytes, timestamp_file_pseudoprogrammer, Dummy4, ExtraArgs, CRP_output_is_ignored, silent)
                            If AAA_temp1 = 0 Then
                                ' The Using block disposes the byte wrapper. The temporary file is
                                ' deleted after the launch returns, whatever its result.
                                Using LaPseudoPrg_as_byte As New GallaNor.HybridData(PseudoPrg_as_bytes)
                                    ' The extension passed is that of the temporary name (".xxx"),
                                    ' not of the original calibration file.
                                    AAA_temp1 = LanciaPseudoProgrammerOAltraAppicazioneEsternaConfigurataNelDevice(owner, LaPseudoPrg_as_byte, Path.GetExtension(timestamp_file_pseudoprogrammer), enviro, PROGRAMMER_ID, Me._communication.DevIDVAR(targetDatabaseNameAux).ProtocolType, ForcedIP, silent)
                                    LandaVik.FileModule.SafeKill(timestamp_file_pseudoprogrammer)
                                End Using
                            End If
                        End If

                    End If

                Case CInt(ECTDbClassLibrary.JalvaNo.ChannelKind.E.EXE_PROGRAMMER)
                    ' If the row gives no ExtApp_FileName, ExternalApplication keeps whatever
                    ' value the field already held from an earlier call.
                    ExternalApplicationIsPseudoprogrammer = False
                    If MemoryMapDataSource.Columns.Contains("ExtApp_FileName") Then
                        If LandaVik.StringModule.StringaNonNull(CurrentMemoryrow, "ExtApp_FileName") <> "" Then
                            ExternalApplication = GallaNor.BriraLix.TranslatedFileName(CStr(CurrentMemoryrow("ExtApp_FileName")))
                            ExternalApplication_Parameters = LandaVik.StringModule.StringaNonNull(CurrentMemoryrow, "ExtApp_Parameters")
                            ExternalApplication_Parameters = Replace(ExternalApplication_Parameters, "{d}", NomeCompletoFileDeviceTarget)
                        End If
                    End If

                    Dim AppOnPcOK As Boolean = False
                    If File.Exists(ExternalApplication) Then
                        AppOnPcOK = True
                    Else
                        If Not silent Then
                            Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 196, New String() {ExternalApplication})
                        End If
                        AAA_temp1 = 10313   'pseudo programmer not found
                    End If

                    If AppOnPcOK Then
                        ' Unlike the pseudoprogrammer path, the calibration data is passed as it
                        ' is, with the extension taken from its own file name.
                        AAA_temp1 = LanciaPseudoProgrammerOAltraAppicazioneEsternaConfigurataNelDevice(owner, CalibrationHybridData, Path.GetExtension(CalibrationHybridData.Filename(False, "")), enviro, PROGRAMMER_ID, Me._communication.DevIDVAR(targetDatabaseNameAux).ProtocolType, ForcedIP, silent)
                    End If

                Case Else
                    GallaNor.MessageModule.SendDebugMessage(6, "Mem tab app 0")
                    Select Case CategoriaCalibrazione

                        Case LandaVik.LorneNex.SoftwareCategory.Calibration

                            ' Main calibrations go through the dedicated routine with both device
                            ' database names and the column suffix.
                            AAA_temp1 = TrasmissioneCalibrazionePrincipale(owner, silent, CalibrationHybridData, NomeCompletoFileCalibrazioneOriginale, NomeCompletoFileDeviceTarget, _Tabelle_Database_impostazioni, NomeDB_impostazioni, AbsoluteNotFilteredMemoryMapCalibration0BasedIndex, CodiceInterfacciaCan, PROGRAMMER_ID, SerialeECU, istruzioni, DatabaseNameAux, suffix, TestIdDeviceModificato, NuovoValoreTestIddevice)

                        Case Else

                            Dim FromAddresS As New GallaNor.AddressS
                            Dim Moduli_da_inviare As Integer

                            FromAddresS.Initialize()
                            ' The start address comes from XA_AMMStartAddress or
                            ' XA_AMMStartAddress_PermanentWrite, depending on suffix.
                            FromAddresS = _communication.Get_XA_AMMStartAddress(UseExtendedAddressing, targetDatabaseNameAux, CurrentMemoryrow, String.Format("XA_AMMStartAddress{0}", suffix))

                            If Not FromAddresS.IsOK() Then
                                If Not silent Then
                                    Call _communication.MessaggioProblemaComunicazione(targetDatabaseNameAux, _commonMenu, CommErrorCode, _
                                                                             GallaNor.EvneZa.VoceDiDatabaseMenu(_commonMenu, _
                                                                             "CommunicationErrorMessages", _
                                                                             "DETAILED_ERROR_SelectedCalibration_Address", LanguageCode, Nothing), False)
                                End If
                                ' The early returns below dispose the dataset but skip the
                                ' notification at the end of the method.
                                _Tabelle_Database_impostazioni.Dispose()
                                Return 10401
                            End If


                            Dim Risultato As Boolean
                            Dim fixed_address As Boolean = False

                            ' Reads the number of modules to send from XAV_SizeValue (plus suffix)
                            ' into Moduli_da_inviare. A False result means the size could not be
                            ' resolved.
                            Risultato = _communication.GetLunghezzaTabella(UseExtendedAddressing, CurrentMemoryrow, targetDatabaseNameAux, "", "", "XAV_SizeValue" & suffix, Moduli_da_inviare, fixed_address)

                            If Risultato = False Then
                                If Not silent Then
                                    Call _communication.MessaggioProblemaComunicazione(targetDatabaseNameAux, _commonMenu, CommErrorCode, _
                                                                             GallaNor.EvneZa.VoceDiDatabaseMenu(_commonMenu, _
                                                                             "CommunicationErrorMessages", _
                                                                             "DETAILED_ERROR_CalibrationSize", LanguageCode, Nothing), False)
                                End If
                                _Tabelle_Database_impostazioni.Dispose()
                                Return 10402
                            End If

                            ' A count of zero or less is rejected with the same code, 10402, as a
                            ' failed size read; message 89 shows the count.
                            If Moduli_da_inviare <= 0 Then
                                If Not silent Then
                                    Call Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 89, New String() {Str(Moduli_da_inviare)})
                                End If
                                _Tabelle_Database_impostazioni.Dispose()
                                Return 10402
                            End If

                            Dim ToAddresS As New GallaNor.AddressS

                            ToAddresS.Initialize()
                            Dim risultato_pagamento_fisso_esterno As Boolean
                            Dim PageSizeFromCat As Integer
                            Dim ByteUpdateDelayFromCat As Double

                            ' Preset to True before being handed to the page-size lookup.
                            risultato_pagamento_fisso_esterno = True

                            PageSizeFromCat = ECTDbClassLibrary.ZenbeDor.PageSizeFromOpenedDatabase(CurrentMemoryrow, suffix, risultato_pagamento_fisso_esterno)
                            ByteUpdateDelayFromCat = ECTDbClassLibrary.ZenbeDor.ByteUpdateDelayFromOpenedDatabase(CurrentMemoryrow, suffix)

                            GallaNor.MessageModule.SendDebugMessage(6, "Mem tab app ecf/lrn 0")
                            ' Writes the map from FromAddresS for Moduli_da_inviare modules, using
                            ' the row's page size and per-byte delay.
                            AAA_temp1 = SendMapFromPCToECU(owner, silent, CalibrationHybridData, NomeCompletoFileCalibrazioneOriginale, targetDatabaseNameAux, FromAddresS, Moduli_da_inviare, ToAddresS, PageSizeFromCat, ByteUpdateDelayFromCat, risultato_pagamento_fisso_esterno)

                            If AAA_temp1 = 0 Then
                                GallaNor.MessageModule.SendDebugMessage(6, "Mem tab app ecf/lrn 1")
                                ' Only ECF maps are followed by an ECU reset, and only after a
                                ' successful write; LRN maps end here.
                                If CategoriaCalibrazione = LandaVik.LorneNex.SoftwareCategory.Ecf Then
                                    AAA_temp1 = Reset_ECU_euro12_type(owner, silent, NomeCompletoFileDeviceTarget, _Tabelle_Database_impostazioni, NomeDB_impostazioni)
                                End If
                            End If
                    End Select

            End Select

            ' The dataset is disposed once here on the normal path, after every branch of the
            ' transport selection.
            _Tabelle_Database_impostazioni.Dispose()

        End If

        'Ricavo il nome univoco della calibrazione e mando in giro il messaggio
        Dim guid0 As String = Guid.NewGuid.ToString
        ' For "map.lrn" this gives "lrn": GetExtension keeps the dot and Trim removes it.
        Dim CalibrationExtensionWithoutStartingDot As String = Path.GetExtension(NomeCompletoFileCalibrazioneOriginale).Trim("."c)
        ' The index is converted to 1-based for the notice, and CustomBase 1200 becomes message
        ' code 1206. A fresh GUID is sent with each call.
        NotifySomethingAboutCalibration(NomeCompletoFileDeviceTarget, CategoriaCalibrazione, CalibrationExtensionWithoutStartingDot, AbsoluteNotFilteredMemoryMapCalibration0BasedIndex + 1, guid0, 1200)

        Return AAA_temp1

    End Function

    ''' <summary>
    ''' Sends a calibration descriptor with zero address and sizes and page size 1 to the window
    ''' titled "TELLARODN_MAINMENU_MSG_MANAGER". If that window is not found, nothing is sent.
    ''' </summary>
    Public Sub NotifySomethingAboutCalibration(ByVal NomeCompletoFileDeviceTarget As String, ByVal CategoriaCalibrazione As Integer, ByVal CalibrationExtensionWithoutStartingDot As String, ByVal AbsoluteNotFilteredMemoryMapCalibration1BasedIndex As Integer, myguid As String, ByVal CustomBase As Integer)
        Dim CalibrationCopy As New GallaNor.EvneZa.PassaggioDatiEditazioneCalibrazione
        ' Only the device file name without folder and extension is sent.
        CalibrationCopy.FullDeviceNameWithMultiIDAndElf = Path.GetFileNameWithoutExtension(NomeCompletoFileDeviceTarget)
        CalibrationCopy.CalibrationCategory = CategoriaCalibrazione
        CalibrationCopy.CalibrationDescriptor = ""
        CalibrationCopy.CalibrationExtensionWithoutStartingDot = CalibrationExtensionWithoutStartingDot
        CalibrationCopy.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex = AbsoluteNotFilteredMemoryMapCalibration1BasedIndex
        CalibrationCopy.CalibrationStartAddress = 0
        CalibrationCopy.CalibrationSize = 0
        CalibrationCopy.DD_ByteUpdateDelay = 0
        CalibrationCopy.DD_PageSize = 1
        CalibrationCopy.ChangedMemoryAreaStartAddress = 0
        CalibrationCopy.ChangedMemoryAreaSize = 0
        CalibrationCopy.ECTModifierClientID = GallaNor.EvneZa.ECTModifierClientIDEnum.EngFDT
        CalibrationCopy.ECTObjectGUID = myguid
        CalibrationCopy.StartTick = 0
        CalibrationCopy.Index = 0
        Try
            Dim windowHandle As IntPtr = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_MAINMENU_MSG_MANAGER")
            ' A zero handle means the window was not found, and nothing is sent.
            If windowHandle.ToInt32 <> 0 Then
                Dim CalibrationarrayDiByte(CalibrationCopy.StructureSize()) As Byte
                Dim somebytes() As Byte = CalibrationCopy.ToByteArray()
                ' The unmanaged block is StructureSize bytes, and Marshal.Copy copies exactly that
                ' many. ToByteArray must return at least that many bytes, or the copy throws and
                ' the outer Catch ends the call silently.
                Dim ptr0 As IntPtr = System.Runtime.InteropServices.Marshal.AllocCoTaskMem(CalibrationCopy.StructureSize)
                Try
                System.Runtime.InteropServices.Marshal.Copy(somebytes, 0, ptr0, CalibrationCopy.StructureSize)
                Dim SomethingInterestingAboutCalibrationDataStructMessage As New GallaNor.MessageModule.COPYDATASTRUCT
                SomethingInterestingAboutCalibrationDataStructMessage.cbData = CalibrationCopy.StructureSize
                SomethingInterestingAboutCalibrationDataStructMessage.dwData = IntPtr.Zero
                SomethingInterestingAboutCalibrationDataStructMessage.lpData = ptr0
                ' The receiver tells this notice apart by wParam, which is CustomBase + 6.
                GallaNor.MessageModule.SuperSendMessageCopy(windowHandle, GallaNor.MessageModule.WM_COPYDATA, CustomBase + 6, SomethingInterestingAboutCalibrationDataStructMessage)
                Finally
                    ' Freed in Finally, so the block is released even if the send throws.
                    System.Runtime.InteropServices.Marshal.FreeCoTaskMem(ptr0)
                End Try
            End If
        Catch
        End Try
    End Sub

    Public Function Client_SendFirmwareAndMapFromPCToECU(ByVal owner As System.Windows.Forms.Form, ByVal Buffone() As Byte, ByVal NomeOggettoLocale As String, ByVal Title1 As String, ByVal Title2 As String, ByVal ResetEsplicito As Boolean, ByVal ResetVar As VallaLin.SyneBex.ResetType, ByVal TempodiSpegnimentoIpotizzatoInSec As Double, ByVal TimeLeft As VallaLin.SyneBex.TimeLeftType, ByVal Lunghezza_massima_bin As Integer, ByVal Indirizzo_assoluto As ULong, ByVal Indirizzo_interno_a_file As Long, ByVal CarattereFirmware As String, ByVal devicename As String, ByVal Invia_inizio_e_lunghezza As Integer, ByVal Invia_lunghezza_word_dopo_ACK As Integer, ByVal Invia_lunghezza_e_lunghezza_Dword_dopo_ACK As Integer, ByRef TestIdDevice As Boolean, ByVal GeneralCpVersion As Integer, ByVal PacketPacketuSecInterval As Integer, ByVal PausaMillesimiDopoAcknowledgeCancellazioneFlash As Double, ByVal NomeFirmwareOriginale As String, ByVal NomeTabellaOriginale As String, ByVal CodiceInterfacciaCan As Integer, ByVal CodiceDelSofwareProgrammatore As Integer, ByVal SerialeECU As String, ByRef StatoCorrente_Code() As Integer, ByRef StatoCorrente_Text() As String, ByVal AllowRetry As Boolean, ByVal MSG_Array() As String, ByVal CheckSum_TimeOutLimit_mSec As Integer, ByVal LetturaInizioTSProibita As Boolean, ByVal istruzioni() As Instruction, ByVal DeviceNameAux As String, Optional ByRef DurataLoopAckInmSec As Double = 0.0) As Boolean

        Dim Lunghezza2 As Integer
        Dim Lunghezza1 As Integer
        Dim Pacchetto() As Integer
        Dim Pacchetto_Lunghezza As Integer
        Dim Lunghezza_corrente As ULong
        Dim Indirizzoh_assoluto_iniziale_tabella As ULong
        Dim Indirizzo_interno_iniziale_tabella As ULong
        Dim MyArray(7) As Byte
        Dim Pacchetto_estensione As String
        Dim Package_number_from_fw_send As Integer
        Dim Package_number_first_usage As Integer
        Dim FromAddr_inside As ULong


        ReDim Pacchetto(10)

        ' Zero means the default checksum timeout of 5000 ms.
        If CheckSum_TimeOutLimit_mSec = 0 Then
            CheckSum_TimeOutLimit_mSec = 5000
        End If

        ' Index 0 is a placeholder and errors are appended from index 1, so UBound greater than 0
        ' always means at least one error was recorded.
        ReDim StatoCorrente_Code(0)
        ReDim StatoCorrente_Text(0)

        Client_SendFirmwareAndMapFromPCToECU = False

        ' A new progress form is created on each call and closed and released at the end.
        ProgrammingForm = New BitRateDisplay.ProgramInterfaceForm()

        InizializzaProgrammazione()

        Call MostraProgresso(Title1, Title2)


        ProgrammingForm.TProgressBar.Value = 0
        ProgrammingForm.TProgressBar.Visible = True
        Dim RA_Tabellino_da_spedire As Integer

        ' Derives from the buffer the number of packages to send, the current length and the start
        ' addresses. A failure is recorded as an out-of-range write address.
        If RicavaInidirizziELunghezzaDaBuffone(Buffone, Invia_inizio_e_lunghezza, Indirizzo_assoluto, Indirizzo_interno_a_file, RA_Tabellino_da_spedire, Lunghezza_massima_bin, Lunghezza_corrente, FromAddr_inside, Indirizzoh_assoluto_iniziale_tabella, Indirizzo_interno_iniziale_tabella) = False Then
            Call AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Indirizzo_di_scrittura_fuori_limiti, "")
            GoTo Etichetta_2
        End If


' Jumped back to after each successful checksum, so the handshake loops and the transmission run
' again.
Etichetta_1:

        Gestione_frmStato_Programmazione("SINGLE", MSG_Array(0) & LandaVik.StringModule.Virgolette() & NomeOggettoLocale & LandaVik.StringModule.Virgolette())


        Logga("Inizio loops", True)


        ' The handshake loops must return exactly 1. Any other value goes straight to cleanup.
        If MacroLoopsAuto(owner, CodiceDelSofwareProgrammatore, devicename, TestIdDevice, StatoCorrente_Code, StatoCorrente_Text, CarattereFirmware, Invia_inizio_e_lunghezza, Lunghezza_corrente, RA_Tabellino_da_spedire, GeneralCpVersion, 1, ResetEsplicito, ResetVar, TimeLeft, NomeOggettoLocale, TempodiSpegnimentoIpotizzatoInSec, MSG_Array, LetturaInizioTSProibita _
                          , DurataLoopAckInmSec, istruzioni, DeviceNameAux) <> 1 Then
            Logga("Errore nei loops", True)
            GoTo Etichetta_2
        End If

        ' The loops can return 1 and still have appended errors, which also aborts.
        If UBound(StatoCorrente_Code) > 0 Then
            Logga("Errore nei loops (trovati errori)", True)
            GoTo Etichetta_2
        End If


        Gestione_frmStato_Programmazione("APPEND", MSG_Array(4))

        'Pausa millesimi prima della trasmissione

        If Invia_lunghezza_word_dopo_ACK Then
            ' The Integer flags act as Booleans, so any non-zero value enables the packet. The
            ' optional pause runs before the length word is sent.
            If PausaMillesimiDopoAcknowledgeCancellazioneFlash > 0 Then
                Call GallaNor.TimeModule.DoubleMsPause(PausaMillesimiDopoAcknowledgeCancellazioneFlash)
            End If
            ' Sends the package count as a 2-byte big-endian word with command 2. For example, 300
            ' packages gives bytes 1 and 44.
            Lunghezza2 = 2
            MyArray(0) = CByte(RA_Tabellino_da_spedire \ 256S And 255S)
            MyArray(1) = CByte(RA_Tabellino_da_spedire And 255S)
            _communication.SCO_GenericaScritturaPacchettoCan_ker(devicename, CByte(2), Lunghezza2, MyArray)
            PrintBitRateLabel(devicename, ActiveBitRate)
        End If

        If Invia_lunghezza_e_lunghezza_Dword_dopo_ACK Then
            ' Sends 3 bytes of address and then 3 bytes of count, both big-endian. Address 70000
            ' gives 1, 17, 112, and count 300 gives 0, 1, 44; anything above 24 bits is dropped by
            ' the And 255 masks.
            Lunghezza2 = 6
            MyArray(0) = CByte(Indirizzo_assoluto \ 65536L And 255L)
            MyArray(1) = CByte(Indirizzo_assoluto \ 256L And 255L)
            MyArray(2) = CByte(Indirizzo_assoluto And 255L)
            MyArray(3) = CByte(RA_Tabellino_da_spedire \ 65536 And 255)
            MyArray(4) = CByte(RA_Tabellino_da_spedire \ 256S And 255S)
            MyArray(5) = CByte(RA_Tabellino_da_spedire And 255S)
            _communication.SCO_GenericaScritturaPacchettoCan_ker(devicename, CByte(6), Lunghezza2, MyArray)
            PrintBitRateLabel(devicename, ActiveBitRate)
        End If

        PrintBitRateLabel(devicename, ActiveBitRate)

        ' A False result means SpedizioneDati failed, and control goes to cleanup.
        If SpedizioneDati(Buffone, Lunghezza_corrente, RA_Tabellino_da_spedire, _
                    devicename, PacketPacketuSecInterval, Package_number_from_fw_send, Package_number_first_usage, _
                    StatoCorrente_Code, StatoCorrente_Text, Indirizzoh_assoluto_iniziale_tabella, Indirizzo_interno_iniziale_tabella, _
                    NomeFirmwareOriginale, NomeTabellaOriginale, CodiceInterfacciaCan, CodiceDelSofwareProgrammatore, SerialeECU) = False Then
            GoTo Etichetta_2
        End If

        ' When all packages are reported sent, the method waits for the checksum. If it arrives,
        ' the whole cycle restarts at Etichetta_1; if not, control goes to cleanup.
        If Package_number_from_fw_send >= RA_Tabellino_da_spedire Then
            ' Keeps the first package number within 0 to 65535 before the checksum wait.
            Package_number_first_usage = Package_number_first_usage Mod 65536
            Gestione_frmStato_Programmazione("SINGLE", RA_Tabellino_da_spedire.ToString & " / " & RA_Tabellino_da_spedire.ToString)
            Dim Checksum_arrivato As Boolean
            LoopDiAttesaCheckSumDopoSendFirmware(Package_number_first_usage, devicename, StatoCorrente_Code, StatoCorrente_Text, CheckSum_TimeOutLimit_mSec, AllowRetry, Checksum_arrivato)
            If Not Checksum_arrivato Then
                GoTo Etichetta_2
            End If
            GoTo Etichetta_1
        End If


        ' Reached when transmission returned True but fewer packages than required were reported.
        ' A received packet's bytes are turned into error detail text.
        If Pacchetto_Lunghezza > 0 Then
            Select Case Pacchetto(1)
                Case ERRORE_Errore_di_Checksum
                    ' A checksum NACK of length 2 adds ": n" with the reported value; any other
                    ' length adds nothing.
                    If Pacchetto_Lunghezza = 2 Then
                        Pacchetto_estensione = ": " & Trim(Str(Pacchetto(2)))
                    Else
                        Pacchetto_estensione = ""
                    End If
                    Call AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_Ricevuto_NACK, Pacchetto_estensione)
                Case Else
                    Pacchetto_estensione = ":"
                    ' Any other code lists bytes 2 up to the packet length, separated by spaces.
                    For Lunghezza1 = 2 To Pacchetto_Lunghezza
                        Pacchetto_estensione = Pacchetto_estensione & " " & Trim(Str(Pacchetto(Lunghezza1)))
                    Next Lunghezza1
                    Call AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_Imprevisto, Pacchetto_estensione)
            End Select
        Else
            Call AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_Imprevisto, "")
        End If

' Cleanup shared by the success and error paths: it resets the flash write time to 0 and disables
' write-enable every time.
Etichetta_2:

        PrintBitRateLabel(devicename, ApplicationIndex)

        _communication.SCO_Tempo_Scrittura_Flash_uSec(0)

        Logga("Dis. wren", True)
        Gestione_frmStato_Programmazione("APPEND", MSG_Array(Messaggio_DisabilitazioneWren_Index))
        _communication.SCO_DisWren()
        PrintBitRateLabel(devicename, ApplicationIndex)


        ' Error codes double as indexes into MSG_Array. The first error replaces the status text
        ' and later ones are appended.
        If UBound(StatoCorrente_Code) = 0 Then
            Gestione_frmStato_Programmazione("SINGLE", MSG_Array(Messaggio_TrasmissioneOk_Index))
            Client_SendFirmwareAndMapFromPCToECU = True
        Else
            Gestione_frmStato_Programmazione("SINGLE", MSG_Array(StatoCorrente_Code(1)) & Trim(StatoCorrente_Text(1)))
        End If
        For Lunghezza1 = 2 To UBound(StatoCorrente_Code)
            Gestione_frmStato_Programmazione("APPEND", MSG_Array(StatoCorrente_Code(Lunghezza1)) & Trim(StatoCorrente_Text(Lunghezza1)))
        Next Lunghezza1

        ' With errors, the accumulated status text is shown in a warning box; on success the
        ' method pauses 1000 ms before the form closes.
        If UBound(StatoCorrente_Code) > 0 Then
            Call Filtered_Gestione_MsgBox(owner, ProgrammingForm.TestoStato.Text, MsgBoxStyle.Exclamation, "Warning!")
        Else
            Call GallaNor.TimeModule.msPause(1000)
        End If

        PrintBitRateLabel(devicename, ApplicationIndex)
        Logga("Fine procedura.", True)
        ProgrammingForm.TProgressBar.Visible = False
        ' ProgrammingForm is set to Nothing after closing, so the next call starts with a new
        ' form.
        ProgrammingForm.Close()
        ProgrammingForm = Nothing

    End Function


End Class
End Namespace
