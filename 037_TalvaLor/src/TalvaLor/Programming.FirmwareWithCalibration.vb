' Prepares a firmware-like binary, optionally patched with calibration bytes, and hands it to the
' ECU send routine together with transfer settings read from the programming database. The entry
' function reads the MemoryMap row whose ID matches the binary's file extension, builds the data
' buffer either straight from the file or through
' ReadFwLikeBinaryFileAndMergeItWithCalibrationBinaryFile, reads the reset command via
' LeggiParametriReset, and sends only while holding the communication lock. The merge path relies
' on Leggi_Indirizzi, which takes big-endian 4-byte address fields out of the binary through
' GetAddressFromBufferAtGivenIndex and rejects inconsistent ranges. CallControllaCampiSpegnimento
' runs before the row is read, so the shutdown columns that are read without checks exist.
' Auxiliary-device instructions run at the end whether or not anything was sent.
Imports System.IO
Imports BRISATIXCommLibrary.SyneBex
Imports GallaNor.EvneZa


Namespace TalvaLor
Partial Public Class Programming
    Implements IDisposable


    ''' <summary>
    ''' FIrmware_Update + 1 map
    ''' <para>Forma e spedisce alla ECU il FW + Mappa solo se son tutti e due binary (se non lo sono, ritorna false)</para>
    ''' </summary>
    ''' <param name="owner">Form proprietario per le message box in caso di errore</param>
    ''' <param name="NomeCompletoFileDeviceTarget"></param>
    ''' <param name="Tras_database">Database di programmazione</param>
    ''' <param name="FwLikeBinaryFullFileName">nome completo, path compreso, file binario contenente fw like</param>
    ''' <param name="CalibrationHybridData">contenuto completo file mappa</param>
    ''' <param name="OriginalCalibrationFullFileName">nome completo, path compreso, file mappa (mi server per scrivere la label dell'hex merged FW + Mappa)</param>
    ''' <param name="PROGRAMMER_ID">ID da dare come attaccante a ECU; viene dato solo dopo aver verificato che la ECU è libera</param>
    ''' <param name="SerialeECU">numero seriale della ECU</param>
    ''' <param name="CodiceInterfacciaCan">Codice della interfaccia su cui la ECU è connessa; viene dato solo dopo aver verificato che la ECU è libera</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Gestione_frmTrasTable_GO_FIRMWARE_BOTH(ByVal owner As System.Windows.Forms.Form, ByVal NomeCompletoFileDeviceTarget As String, _
            ByVal Tras_database As DataSet, ByVal databaseIsEncrypted As Boolean, _
            ByVal FwLikeBinaryFullFileName As String, ByRef CalibrationHybridData As GallaNor.HybridData, ByVal OriginalCalibrationFullFileName As String, _
            ByVal CodiceInterfacciaCan As Integer, ByVal PROGRAMMER_ID As Integer, ByVal SerialeECU As String, _
            ByVal Istruzioni() As Programming.Instruction, _
            ByVal DeviceNameAux As String, _
            ByRef TestIdDeviceModificato As Boolean, ByRef NuovoValoreTestIddevice As Boolean) As Boolean

        Dim NomeDevice As String

        Dim Indirizzo_esterno_file_mappa As String = ""

        Dim Dimensione_massima_mappa As Integer

        Dim TestIdDevice As Boolean

        Dim FWSelectorChar As String

        ' Holds the shutdown-time field address and its scaling; it stays empty, with
        ' MaxShutDownTime at 30, unless a matching MemoryMap row supplies them.
        Dim TimeLeft As New TimeLeftType
        ' Filled from the PacketPacketuSecInterval column; it stays 0 when no MemoryMap row
        ' matches.
        Dim MsecAddedForDelay As Integer


        Dim MsecPauseAfterACK As Double
        Dim buffer() As Byte
        Dim bReturn As Boolean


        ' Flash start address pair filled by GetOffLineAddressFromDbAndField; the Eth value is
        ' also used as the position of the address header inside the binary when merging.
        Dim XAFlashStartAddress As UInt64
        Dim XAFlashStartAddressEth As Long

        'variabili di lettura da database  ----------------------
        Dim FileAddressType As Integer
        Dim SendStartAddressAndSizeIntoMessage As Integer
        Dim SendSizeAfterACK As Integer
        Dim SendStartAddressAndSizeAfterACK As Integer

        Dim Tempo_ms_attesaCheckSum As Integer

        Dim Test_On_Off_Ignition_Asking_User As Boolean
        Dim Test_On_Off_Automatic As Boolean

        'parametri che postano l'ora di scadenza
        Dim MaxShutDownTime As Double
        Dim FWAuxAsMap As String

        Dim ReceiveErrorCodes() As Integer
        Dim ReceiveErrorParams() As String

        Dim intelCpVersion As Integer

        Dim resetVar As BRISATIXCommLibrary.SyneBex.ResetType

        ' True only when the reset command resolves to a non-empty address area.
        Dim ResetAddressSpecified As Boolean

        'array to be filled with assigned messages to be displayed on frmTraferimento
        Dim MessageArray(100) As String

        'initialization
        Gestione_frmTrasTable_GO_FIRMWARE_BOTH = False
        'legge i messaggi da visualizzare durante la programmazione
        MessageArray(0) = GetMessaggio_frmStato(1, 0, "")
        ' Indices 0 to 9 are plain progress messages; every named index constant used below must
        ' be at most 100 to fit MessageArray.
        MessageArray(1) = GetMessaggio_frmStato(1, 1, "")
        MessageArray(2) = GetMessaggio_frmStato(1, 2, "")
        MessageArray(3) = GetMessaggio_frmStato(1, 3, "")
        MessageArray(4) = GetMessaggio_frmStato(1, 4, "")
        MessageArray(5) = GetMessaggio_frmStato(1, 5, "")
        MessageArray(6) = GetMessaggio_frmStato(1, 6, "")
        MessageArray(7) = GetMessaggio_frmStato(1, 7, "")
        MessageArray(8) = GetMessaggio_frmStato(1, 8, "")
        MessageArray(9) = GetMessaggio_frmStato(1, 9, "")
        MessageArray(Messaggio_TrasmissioneOk_Index) = GetMessaggio_frmStato(1, Messaggio_TrasmissioneOk_Index, " ")
        MessageArray(ERRORE_Errore_in_ricezione_ENQ) = GetMessaggio_frmStato(1, ERRORE_Errore_in_ricezione_ENQ, "")
        MessageArray(ERRORE_Errore_in_ricezione_ACK) = GetMessaggio_frmStato(1, ERRORE_Errore_in_ricezione_ACK, "")
        MessageArray(ERRORE_Programmazione_interrotta_da_utente) = GetMessaggio_frmStato(1, ERRORE_Programmazione_interrotta_da_utente, "")
        MessageArray(ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati) = GetMessaggio_frmStato(1, ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati, "")
        MessageArray(ERRORE_Indirizzo_di_scrittura_fuori_limiti) = GetMessaggio_frmStato(1, ERRORE_Indirizzo_di_scrittura_fuori_limiti, "")
        MessageArray(ERRORE_Scrittura_dati_fallita) = GetMessaggio_frmStato(1, ERRORE_Scrittura_dati_fallita, "")
        MessageArray(ERRORE_Time_Out_Nessun_Checksum_ricevuto) = GetMessaggio_frmStato(1, ERRORE_Time_Out_Nessun_Checksum_ricevuto, "")
        MessageArray(ERRORE_Errore_di_Checksum) = GetMessaggio_frmStato(1, ERRORE_Errore_di_Checksum, "")
        MessageArray(ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri) = GetMessaggio_frmStato(1, ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri, "")
        MessageArray(Messaggio_ErroreApplicazione_Index) = GetMessaggio_frmStato(1, Messaggio_ErroreApplicazione_Index, "")
        MessageArray(Messaggio_DisabilitazioneWren_Index) = GetMessaggio_frmStato(1, Messaggio_DisabilitazioneWren_Index, "")
        MessageArray(Messaggio_ResetCan_Index) = GetMessaggio_frmStato(1, Messaggio_ResetCan_Index, "")
        MessageArray(ERRORE_Timeout_Aspettando_key_on) = GetMessaggio_frmStato(1, ERRORE_Timeout_Aspettando_key_on, "")
        MessageArray(ERRORE_Timeout_Aspettando_key_off) = GetMessaggio_frmStato(1, ERRORE_Timeout_Aspettando_key_off, "")
        MessageArray(ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off) = GetMessaggio_frmStato(1, ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off, "")
        MessageArray(Messaggio_AttesaAccensione_Index) = GetMessaggio_frmStato(1, Messaggio_AttesaAccensione_Index, "")
        MessageArray(Messaggio_TempoRimastoAlloSpegnimento_Index) = GetMessaggio_frmStato(1, Messaggio_TempoRimastoAlloSpegnimento_Index, "")
        MessageArray(Messaggio_DeviceSpento_Index) = GetMessaggio_frmStato(1, Messaggio_DeviceSpento_Index, "")
        MessageArray(ERRORE_Trasmissione_Interrotta_per_errore_CAN) = GetMessaggio_frmStato(1, ERRORE_Trasmissione_Interrotta_per_errore_CAN, "")
        MessageArray(ERRORE_Errore_Ricevuto_NACK) = GetMessaggio_frmStato(1, ERRORE_Errore_Ricevuto_NACK, "")
        MessageArray(ERRORE_Errore_Imprevisto) = GetMessaggio_frmStato(1, ERRORE_Errore_Imprevisto, "")

        ' Defaults used when no MemoryMap row matches the binary's extension: a shutdown limit of
        ' 30 and no shutdown-time field.
        MaxShutDownTime = 30
        TimeLeft.FieldContent = ""

        MsecAddedForDelay = 0
        MsecPauseAfterACK = 0

        ' With an empty binary name nothing is sent and the function returns False, but the
        ' instructions block at the end still runs.
        If Not FwLikeBinaryFullFileName = "" Then

            'controlla campi spegnimento
            CallControllaCampiSpegnimento(Tras_database, "MemoryMap")

            ' Resolves NomeDevice from the target device file; the CpVersion lookup that follows
            ' is keyed by it.
            Call DeviceProperties.Get_MainDevice_Properties_ByDeviceName(_remoteAgent, _devicesXml, _communication, DeviceList, False, False, False, False, Tras_database, databaseIsEncrypted, NomeCompletoFileDeviceTarget, NomeDevice)

            'Check both with target device's processor id code and Device ID code
            intelCpVersion = _communication.DevIDVAR(NomeDevice).CpVersion

            Dim currentTable As DataTable = Tras_database.Tables("MemoryMap")


            Dim drs() As DataRow
            ' Only rows with ToDeviceVia equal to 1 are candidates for the binary's settings.
            drs = currentTable.Select("ToDeviceVia=" & Str(CByte(1)))

            Dim dr As DataRow
            ' dr is reassigned to the matching row inside the loop; when no ID matches, none of
            ' the settings below are read and every variable keeps its default.
            dr = drs(0)

            For i As Integer = 0 To drs.Length - 1
                ' Compares the row ID with the binary's extension, using UCase on both sides so
                ' the match ignores case.
                If UCase(CStr(drs(i)("ID"))) = UCase(LandaVik.FileModule.GetFileExtWithoutDot(FwLikeBinaryFullFileName)) Then
                    dr = drs(i)
                    'legge i valori dalla tabella dei dati
                    Call _communication.GetOffLineAddressFromDbAndField(dr, "XA_FlashStartAddress", Indirizzo_esterno_file_mappa, _
                                                                                    XAFlashStartAddress, XAFlashStartAddressEth)

                    FileAddressType = dr.Item("FileAddressType")
                    ' MaxSize becomes the size limit passed to the send routine.
                    Dimensione_massima_mappa = dr.Item("MaxSize")

                    SendStartAddressAndSizeIntoMessage = dr.Item("SendStartAddressAndSize")
                    SendSizeAfterACK = dr.Item("SendSizeAfterACK")
                    ' Optional columns: when a column is absent the setting falls back to 0, an
                    ' empty string or False, so databases lacking it can still be used.
                    If currentTable.Columns.Contains("SendStartAddressAndSizeAfterACK") Then
                        SendStartAddressAndSizeAfterACK = dr.Item("SendStartAddressAndSizeAfterACK")
                    Else
                        SendStartAddressAndSizeAfterACK = 0
                    End If
                    If currentTable.Columns.Contains("FWSelectorChar") Then
                        FWSelectorChar = dr.Item("FWSelectorChar")
                    Else
                        FWSelectorChar = ""
                    End If
                    If currentTable.Columns.Contains("TestIdDevice") Then
                        TestIdDevice = dr.Item("TestIdDevice")
                    Else
                        TestIdDevice = False
                    End If

                    If currentTable.Columns.Contains("TogetherWith") Then
                        FWAuxAsMap = Trim(dr.Item("TogetherWith"))
                    Else
                        FWAuxAsMap = ""
                    End If

                    If currentTable.Columns.Contains("PacketPacketuSecInterval") Then
                        MsecAddedForDelay = Val(dr.Item("PacketPacketuSecInterval"))
                    Else
                        ' Unlike the other optional columns, a missing PacketPacketuSecInterval is
                        ' added to the database with default 750 and then read back from the same
                        ' row.
                        Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, currentTable.TableName, "PacketPacketuSecInterval", 4, "750")
                        MsecAddedForDelay = Val(dr.Item("PacketPacketuSecInterval"))
                    End If

                    If currentTable.Columns.Contains("mSecPauseAfterACK") Then
                        MsecPauseAfterACK = Val(dr.Item("mSecPauseAfterACK"))
                    Else
                        MsecPauseAfterACK = 0
                    End If

                    If currentTable.Columns.Contains("TimeOutToCheckSum") Then
                        Tempo_ms_attesaCheckSum = Val(dr.Item("TimeOutToCheckSum"))
                    Else
                        ' Checksum wait defaults to 5000 ms when the column is absent.
                        Tempo_ms_attesaCheckSum = 5000

                    End If

                    If currentTable.Columns.Contains("ManualOffOn") Then
                        Test_On_Off_Ignition_Asking_User = dr.Item("ManualOffOn")
                    Else
                        Test_On_Off_Ignition_Asking_User = False
                    End If

                    If currentTable.Columns.Contains("AllowRetry") Then
                        Test_On_Off_Automatic = dr.Item("AllowRetry")
                    Else
                        Test_On_Off_Automatic = False
                    End If

                    ' These shutdown columns are read without Contains checks;
                    ' CallControllaCampiSpegnimento at the start adds them when missing.
                    MaxShutDownTime = Val(dr.Item("MaxShutDownTime"))
                    TimeLeft.FieldContent = dr.Item("XA_ShutDownTimeAddress")
                    ' The four database factors feed the first four ScaleConverter arguments; the
                    ' remaining arguments are fixed.
                    TimeLeft.Scaling = New GallaNor.ScaleConverter(CSng(Val(dr.Item("G1ScalingShutDownTime"))), _
                                                                               CSng(Val(dr.Item("O1ScalingShutDownTime"))), CSng(Val(dr.Item("G2ScalingShutDownTime"))), CSng(Val(dr.Item("O2ScalingShutDownTime"))), _
                                                                               1.0, 0.0, 1, 0, 0, 0, 0)
                    ' Exit For keeps the first matching row if several share the same ID.
                    Exit For
                End If
            Next

            'nome del file device target senza estensione
            Dim NomeFileDeviceTargetSenzaEstensione As String = LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(NomeCompletoFileDeviceTarget)

            'preparazione del buffer contenete file fw + file map da spedire alla ECU

            Dim NomeRadiceOfsw As String = ""
            Dim NomeRadiceOfmp As String = ""
            Dim NomeRadiceOfmp_Original As String = ""
            Dim NomeEstensioneFileTutti As String = ""
            Dim NomeAreaIndirizzoReset As String = ""
            Dim IndirizzoPuntatoReset As ULong

            Dim TestIdDeviceOrig As Boolean

            Dim bRet As Boolean
            ' An empty TogetherWith value means the binary is sent unmodified. When no row
            ' matched, FWAuxAsMap is never assigned, and VB compares Nothing as equal to "", so
            ' this branch is taken too.
            If FWAuxAsMap = "" Then
                buffer = ApplicationResources.Host.SystemServices.FileSystem.ReadAllBytes(FwLikeBinaryFullFileName)
                bRet = True
            Else
                ' XAFlashStartAddressEth is passed as the header position inside the binary; a
                ' value of 0 or less means no header addresses are read.
                bRet = Me.ReadFwLikeBinaryFileAndMergeItWithCalibrationBinaryFile(owner, FwLikeBinaryFullFileName, CalibrationHybridData, XAFlashStartAddressEth, buffer)
            End If
            ' A failed read or merge skips sending and leaves the result False.
            If bRet Then

                ' The second split overwrites NomeRadiceOfsw and NomeEstensioneFileTutti; only the
                ' two map roots are used from these calls.
                Call LandaVik.FileModule.Split_FileName_Into_Parts(FwLikeBinaryFullFileName, NomeRadiceOfsw, NomeRadiceOfmp, NomeEstensioneFileTutti)
                Call LandaVik.FileModule.Split_FileName_Into_Parts(OriginalCalibrationFullFileName, NomeRadiceOfsw, NomeRadiceOfmp_Original, NomeEstensioneFileTutti)

                Dim NomeFileDi_caricamento_fwmenomapp As String = GetMessaggio_frmStato(1, 90, " ") & NomeFileDeviceTargetSenzaEstensione
                Dim NomeFileDi_caricamento_fwmappa As String = GetMessaggio_frmStato(1, 91, " ")

                ' Label example: roots Fw and Cal give message 91 followed by "Fw + Cal"; with
                ' only the first root the label ends in Fw; otherwise the original calibration
                ' root is appended, which may itself be empty.
                If Not NomeRadiceOfmp = "" And Not NomeRadiceOfmp_Original = "" Then
                    NomeFileDi_caricamento_fwmappa = NomeFileDi_caricamento_fwmappa & NomeRadiceOfmp & " + " & NomeRadiceOfmp_Original
                ElseIf Not NomeRadiceOfmp = "" And NomeRadiceOfmp_Original = "" Then
                    NomeFileDi_caricamento_fwmappa = NomeFileDi_caricamento_fwmappa & NomeRadiceOfmp
                Else
                    NomeFileDi_caricamento_fwmappa = NomeFileDi_caricamento_fwmappa & NomeRadiceOfmp_Original
                End If

                'calcola l'indirizzo di scrittura in eth associato al parametro di reset
                Dim ComandoResetAsIndirizzoContenuto_Di_Controllo As String
                ' Reset settings come only from a single-row Reset table; otherwise the command
                ' address content handed to GetOfflineAddressFromContent is empty.
                LeggiParametriReset(Tras_database, resetVar)
                ComandoResetAsIndirizzoContenuto_Di_Controllo = resetVar.Command_Generic_Address_Content

                Dim AlreadyScaledCommandAddressEth As Long = -1
                LandaVik.ECTDeviceFunctions.GetOfflineAddressFromContent(ComandoResetAsIndirizzoContenuto_Di_Controllo, NomeAreaIndirizzoReset, IndirizzoPuntatoReset, AlreadyScaledCommandAddressEth)

                'controllo che l'indirizzo del comando reset sia specificato
                ResetAddressSpecified = (Not NomeAreaIndirizzoReset = "") And (IndirizzoPuntatoReset >= 0)

                'lock per evitare conflitti con segnalazioni errori automatiche
                If Me._communication.SCO_Client_LockForMe() = 1 Then
                    'salva lo stato originale del bit waiting id hex
                    TestIdDeviceOrig = TestIdDevice
                    'spedizione mappa ------------------
                    bReturn = Client_SendFirmwareAndMapFromPCToECU(owner, buffer, NomeFileDeviceTargetSenzaEstensione, _
                                NomeFileDi_caricamento_fwmenomapp, NomeFileDi_caricamento_fwmappa, ResetAddressSpecified, resetVar, _
                                MaxShutDownTime, TimeLeft, Dimensione_massima_mappa, XAFlashStartAddress, XAFlashStartAddressEth, FWSelectorChar, NomeDevice, _
                                SendStartAddressAndSizeIntoMessage, SendSizeAfterACK, SendStartAddressAndSizeAfterACK, TestIdDevice, intelCpVersion, _
                                MsecAddedForDelay, MsecPauseAfterACK, NomeRadiceOfmp, NomeRadiceOfmp_Original, CodiceInterfacciaCan, PROGRAMMER_ID, SerialeECU, ReceiveErrorCodes, ReceiveErrorParams, _
                                Test_On_Off_Automatic, _
                                MessageArray, _
                                Tempo_ms_attesaCheckSum, _
                                Test_On_Off_Ignition_Asking_User, _
                                Istruzioni, _
                                DeviceNameAux, _
                                0)
                    ' Success needs both a lock result of 1 and a true return from the send; a
                    ' lock result other than 1 skips sending entirely, and the unlock runs only on
                    ' the path that took the lock.
                    If bReturn Then
                        'verifica se lo stato del bit waiting for id  è stato modificato
                        If Not TestIdDeviceOrig = TestIdDevice Then
                            ' The caller learns of a changed TestIdDevice only through these ByRef
                            ' flags, and only after a successful send; otherwise the flags keep
                            ' the values the caller passed in.
                            TestIdDeviceModificato = True
                            NuovoValoreTestIddevice = TestIdDevice
                        End If
                        Gestione_frmTrasTable_GO_FIRMWARE_BOTH = True
                    End If
                    'unlock
                    Call Me._communication.SCO_Client_UnLockForMe()
                End If

            End If


        End If

        ' Auxiliary instructions run after every attempt, including when nothing was sent; a
        ' failure records ERRORE_OperazioniConDeviceAusiliario in the error arrays but does not
        ' change the return value.
        If Istruzioni.Length > 0 Then
            If Not EseguiIstruzioniSuDispositivoAusiliario(Istruzioni, NomeDevice, "AFTERPROGRAMMING") Then
                AssegnaErrore_Auto(ReceiveErrorCodes, ReceiveErrorParams, ERRORE_OperazioniConDeviceAusiliario, "")
            End If
        End If
        Return Gestione_frmTrasTable_GO_FIRMWARE_BOTH

    End Function


    ''' <summary>
    ''' Clears ResetVar to empty and zero first, so no values survive from earlier use; the table is
    ''' read only when it has exactly one row, so zero or several rows both give the empty defaults.
    ''' </summary>
    Public Sub LeggiParametriReset(ByVal Tras_database As DataSet, _
                                      ByRef ResetVar As BRISATIXCommLibrary.SyneBex.ResetType)

        ResetVar.Command_Generic_Address_Content = ""
        ResetVar.Command_ABS_Bytes = 0
        ResetVar.Command_Value = 0

        If Tras_database.Tables.Contains("Reset") Then
            Dim currentTable As DataTable
            currentTable = Tras_database.Tables("Reset")

            If currentTable.Rows.Count = 1 Then

                ResetVar.Command_Generic_Address_Content = CStr(currentTable.Rows(0)("XA_CommandAddress"))
                ResetVar.Command_ABS_Bytes = CInt(currentTable.Rows(0)("Command_ABS_Bytes"))
                ResetVar.Command_Value = CUInt(currentTable.Rows(0)("Command_Value"))

            End If

        End If

    End Sub

    ''' <summary>
    ''' Makes sure the shutdown columns read by Gestione_frmTrasTable_GO_FIRMWARE_BOTH exist in the
    ''' named table, adding each missing one with its default: MaxShutDownTime 30, G1 1, O1 0, G2 0,
    ''' O2 1 and an empty shutdown-time address.
    ''' </summary>
    Public Sub CallControllaCampiSpegnimento(ByVal Tras_database As DataSet, ByVal Nometabella As String)
        'campo indicante il tempo massimo entro il quale necessita la ECU dopo la richiesta
        'tempo od ora MaxShutDownTime
        'parametri che postano l'ora di scadenza
        'campi O G relativi
        'controllo spegnimento
        Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, Nometabella, "MaxShutDownTime", 4, "30")
        Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, Nometabella, "XA_ShutDownTimeAddress", Messaggio_TrasmissioneOk_Index, "")
        Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, Nometabella, "G1ScalingShutDownTime", 7, "1")
        Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, Nometabella, "O1ScalingShutDownTime", 7, "0")
        Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, Nometabella, "G2ScalingShutDownTime", 7, "0")
        Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, Nometabella, "O2ScalingShutDownTime", 7, "1")
    End Sub


    ''' <summary>
    ''' Loads the binary and, when calibration data is given, overwrites the bytes of the
    ''' calibration range with it. Returns False on an empty or missing file name, a read exception,
    ''' rejected header addresses, a negative range size or a calibration read error;
    ''' FwLikeBinaryBuffer holds the file contents whenever the read itself succeeded.
    ''' </summary>
    Public Function ReadFwLikeBinaryFileAndMergeItWithCalibrationBinaryFile(ByVal owner As System.Windows.Forms.Form, ByVal FwLikeBinaryFullFileName As String, ByRef CalibrationHybridData As GallaNor.HybridData, ByVal Indirizzo_interno_a_file As Long, ByRef FwLikeBinaryBuffer() As Byte) As Boolean
        'return value indicates if something goes wrong

        Dim fwLikesSwStartAddress As Long
        Dim fwLikesSwStopAddress As Long
        Dim calibrationStartAddress As Long
        Dim calibrationStopAddress As Long

        If FwLikeBinaryFullFileName = "" Then
            Return False
        End If

        If Not File.Exists(FwLikeBinaryFullFileName) Then
            Return False
        End If

        'carico il buffer programmi
        Try
            FwLikeBinaryBuffer = ApplicationResources.Host.SystemServices.FileSystem.ReadAllBytes(FwLikeBinaryFullFileName)
        Catch ex As Exception
            Return False
        End Try


        'inizializzazione: imposta la dimensione del buffer
        Dim Dimensione_buffer_portante As Long = UBound(FwLikeBinaryBuffer) + 1
        ' Nothing for the calibration means only the software range is checked and the file is
        ' returned unmodified.
        Dim CalibrationExists As Boolean = Not (CalibrationHybridData Is Nothing)

        'calcola gli indirizzi di area programmi e calibrazione
        If Not Leggi_Indirizzi(owner, Indirizzo_interno_a_file, fwLikesSwStartAddress, fwLikesSwStopAddress, CalibrationExists, calibrationStartAddress, calibrationStopAddress, FwLikeBinaryBuffer) Then
            Return False
        End If

        If Not CalibrationExists Then
            Return True
        End If

        'dimensione area dati di calibrazione
        Dim Iter As Integer = (calibrationStopAddress - calibrationStartAddress) + 1

        'controllo indirizzi
        If Iter < 0 Then
            ' Iter counts the range inclusively, so start 100 and stop 199 give 100; a stop two or
            ' more below the start makes it negative and aborts the merge.
            Return False
        End If

        'serve a prevenite crash su alcuni file (CodeType o Nano) non formati in modo corretto ovvero senza blocco area dati di calibrazione
        Dim DatiCalibrazToMerge() As Byte = New Byte(0) {}

        'prende i dati di calibrazione dal pacchetto precaricato
        DatiCalibrazToMerge = CalibrationHybridData.Buffer
        ' The error is checked after Buffer has been taken; a non-empty GetError aborts before any
        ' byte is patched.
        If Not (CalibrationHybridData.GetError() = "") Then
            'gestione errore: interruzione lettura file o file mancante
            Return False
        End If

        Dim DimensioneBufferDatiCalib As Integer = DatiCalibrazToMerge.Length

        'merge dati con messaggio batch
        If CalibrationExists Then

            'pass over data and flash data
            Dim StartIndex_lato_buffer_rel_di_allocazione As Integer

            'setta lo start index lato buffer
            StartIndex_lato_buffer_rel_di_allocazione = calibrationStartAddress - fwLikesSwStartAddress

            ' The target index is the calibration address minus the software start, because buffer
            ' index 0 holds the byte at fwLikesSwStartAddress. Example: software start 32768, file
            ' length 65536, calibration 65536 to 69631 give Iter 4096 and start index 32768; with
            ' only 1000 calibration bytes, indices 32768 to 33767 are overwritten.
            For RRR = 0 To Iter - 1

                'copia il dato solo se rientra nel buffer programmi e nei dati di calibrazione disponibili
                If RRR + calibrationStartAddress <= fwLikesSwStartAddress + Dimensione_buffer_portante - 1 AndAlso RRR < DatiCalibrazToMerge.Length Then

                    ' Bytes whose address lies past the end of the binary, or beyond the supplied
                    ' calibration data, are skipped rather than raising an error.
                    FwLikeBinaryBuffer(StartIndex_lato_buffer_rel_di_allocazione + RRR) = DatiCalibrazToMerge(RRR)

                End If


            Next RRR

        End If

        'return success
        Return True

    End Function

    ''' <summary>
    ''' Reads the software range, and the calibration range when CalibrationExists, from consecutive
    ''' big-endian 4-byte fields starting one byte before addressAreaStartIndex, then validates
    ''' them. Any exception while reading, such as a header that runs past the buffer end, returns
    ''' False without a message.
    ''' </summary>
    Public Function Leggi_Indirizzi(ByVal owner As Windows.Forms.Form, ByVal addressAreaStartIndex As Long, _
                                        ByRef fwLikesSwStartAddress As Long, ByRef fwLikesSwStopAddress As Long, _
                                        ByVal CalibrationExists As Boolean, ByRef calibrationStartAddress As Long, ByRef calibrationStopAddress As Long, _
                                        ByVal binaryBuffer As Byte()) As Boolean

        Dim Ind As Integer

        'legge gli indirizzi di flash 

        Try

            'recupera di inizio e fine memoria da file
            If addressAreaStartIndex > 0 Then

                'setta l'indice in modo da puntare al primo carattere dopo l'add specification
                Ind = addressAreaStartIndex - 1

                'legge gli indirizzi di memoria
                fwLikesSwStartAddress = GetAddressFromBufferAtGivenIndex(binaryBuffer, Ind, 4)
                ' Fields follow each other with no gap: software start at Ind, software stop at
                ' Ind+4, calibration start at Ind+8, calibration stop at Ind+12.
                Ind += 4

                fwLikesSwStopAddress = GetAddressFromBufferAtGivenIndex(binaryBuffer, Ind, 4)

                'mappa
                If CalibrationExists Then
                    Ind += 4
                    calibrationStartAddress = GetAddressFromBufferAtGivenIndex(binaryBuffer, Ind, 4)

                    Ind += 4
                    calibrationStopAddress = GetAddressFromBufferAtGivenIndex(binaryBuffer, Ind, 4)

                Else

                    ' Without calibration the map addresses are forced to 0.
                    calibrationStartAddress = 0
                    calibrationStopAddress = 0

                End If


            End If

        Catch ex As Exception
            Return False
        End Try

        ' Accepted when there is no header index (addressAreaStartIndex 0 or less, which leaves
        ' the ByRef addresses untouched), or when each range present has stop strictly above start
        ' and a span under 1048576 bytes. Example: start 0 with stop 1048576 is rejected, and stop
        ' 1048575 passes.
        Try
            'controllo indirizzi lettura da file
            If ((addressAreaStartIndex <= 0)) _
                Or ((CalibrationExists = True) _
                    And (fwLikesSwStopAddress > fwLikesSwStartAddress) _
                    And (fwLikesSwStopAddress - fwLikesSwStartAddress < 1048576.0) _
                    And (calibrationStopAddress > calibrationStartAddress) _
                    And (calibrationStopAddress - calibrationStartAddress < 1048576.0)) _
                Or ((CalibrationExists = False) _
                    And (fwLikesSwStopAddress > fwLikesSwStartAddress) _
                    And (fwLikesSwStopAddress - fwLikesSwStartAddress < 1048576.0)) Then

                Return True

            Else

                'bad file
                Dim errtext As String

                ' The message lists software start, then calibration start and end if present,
                ' then software end, one per line separated by CR LF.
                errtext = "Bin Start:" & Str(fwLikesSwStartAddress) & ChrW(13) & ChrW(10)
                If CalibrationExists Then

                    errtext = errtext & "Map Start:" & Str(calibrationStartAddress) & ChrW(13) & ChrW(10)
                    errtext = errtext & "Map End:" & Str(calibrationStopAddress) & ChrW(13) & ChrW(10)

                End If
                errtext = errtext & "Bin End:" & Str(fwLikesSwStopAddress)

                ' Shows the rejected addresses to the user through owner before returning False.
                Filtered_Gestione_MsgBox(owner, errtext, MsgBoxStyle.OkOnly, "?")
                Return False

            End If

        Catch ex As Exception
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Builds an unsigned big-endian value from addressLength bytes starting at startIndex.
    ''' Example: bytes 00 01 02 03 give ((0*256+1)*256+2)*256+3 = 66051. An index past the buffer
    ''' end throws, and Leggi_Indirizzi catches it.
    ''' </summary>
    Public Function GetAddressFromBufferAtGivenIndex(ByVal buffer As Byte(), ByVal startIndex As Integer, ByVal addressLength As Short) As Long

        Dim TMPAddress As Long
        Dim II As Integer

        'inizializzazioni
        TMPAddress = 0

        ' The loop stops one byte short and multiplies after each add, so the last byte is added
        ' unshifted. On exit VB leaves II at startIndex + addressLength - 1, the last byte; with
        ' addressLength 1 the body never runs and II equals startIndex.
        For II = startIndex To startIndex + addressLength - 2
            TMPAddress = TMPAddress + buffer(II)
            TMPAddress = TMPAddress * 256
        Next II
        TMPAddress = TMPAddress + buffer(II)

        Return TMPAddress

    End Function


End Class

End Namespace
