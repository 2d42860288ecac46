' Wait loops for automated device programming over CAN: waiting for the device to switch off, to
' announce itself after key-on, to acknowledge a flash erase, and to return a firmware checksum,
' plus small helpers for time-left readout, logging, auxiliary-device scripts, reset commands and
' formatting. Each loop polls through the shared _communication object and calls
' Application.DoEvents so the form stays responsive. Each loop also checks
' ProgrammingForm._escapePressed, clearing it when it aborts. Failures are not thrown; they are
' recorded with AssegnaErrore_Auto into the ByRef StatoCorrente_Code/StatoCorrente_Text arrays,
' which callers inspect afterwards. The key-on loop returns by reference whether replies must
' carry the device ID, and the flash-erase ACK loop takes that same flag as input.
#Region "import"

Imports System.Threading
Imports ZalreTra.SharedClassModule
Imports VallaLin
Imports GallaNor
Imports IxneLor
Imports LandaVik
Imports ECTDbClassLibrary.DBAccess_Module
Imports RemoteDeviceManagementInterface

#End Region

Namespace TalvaLor
Partial Public Class Programming
    Implements IDisposable
    '*******************************************
    '    Modulo gestione errori
    '*******************************************

    Public Sub LoopDiAttesaCommutazioneSuOff_Auto(ByVal owner As System.Windows.Forms.Form,
                                                  ByRef DetectedDeviceCount As Integer,
                                                  ByVal DeviceName As String,
                                                  ByVal CpVersion As Integer,
                                                  ByVal TimeLeft As VallaLin.SyneBex.TimeLeftType,
                                                  ByRef OKDevice As Boolean,
                                                  ByRef StatoCorrente_Code() As Integer,
                                                  ByRef StatoCorrente_Text() As String,
                                                  ByVal NomeOggettoLocale As String,
                                                  ByVal ResetEsplicito As Boolean,
                                                  ByVal TempodiSpegnimentoIpotizzatoInSec As Double,
                                                  ByVal MSG_Array() As String)

        ' Waits until the device stops answering. The limit is the larger of 10 s and the
        ' hypothesised switch-off time, and it applies only until the device's time-left value is
        ' seen changing. After that, the time counted from the change is checked against the
        ' hypothesised time instead. Runtime errors go to TrattaErrore, which shows a message box
        ' and leaves through Uscita.
        On Error GoTo TrattaErrore
        Dim TimeOutLimit = 10000
        Dim tempo_calcolato, Ateb, Bteb As Long
        Dim stringaprec As String = ""
        Dim Addres As New AddressS 'assign the CP byte addres var
        Dim dumplen As Integer
        ' Raises the base limit only when the hypothesised time is longer, for example 25 s
        ' becomes 25000 ms, while 4 s keeps the default 10000 ms.
        If TempodiSpegnimentoIpotizzatoInSec * 1000 > TimeOutLimit Then TimeOutLimit = CInt(TempodiSpegnimentoIpotizzatoInSec * 1000)
        stringaprec = ""
        ' aggiunge il messaggio "Device : OFF sulla label Stato del frmStato_programmazione"
        Gestione_frmStato_Programmazione("SINGLE", MSG_Array(0) & LandaVik.StringModule.Virgolette & NomeOggettoLocale & LandaVik.StringModule.Virgolette)
        If Not ResetEsplicito Then
            Gestione_frmStato_Programmazione("APPEND", MSG_Array(1))
        End If

        DetectedDeviceCount = 0
        ' Baseline reading of the time-left field. TimeLeftCal returns "-1" when the field is
        ' empty or its address cannot be resolved, so this is -1 and the countdown display below
        ' is skipped.
        tempo_calcolato = CLng(Val(TimeLeftCal(TimeLeft, DeviceName)))
        ' Bteb stays 0 until the time-left value first differs from the baseline; it then holds
        ' the tick count of that change and switches which timeout applies.
        Bteb = 0
        Dim Tempo_iniziale As Long = My.Computer.Clock.TickCount
        Do
            PrintBitRateLabel(DeviceName, ApplicationIndex)

            ' This first timeout is active only while no change in time-left has been seen. Once
            ' the countdown moves, only the hypothesised-time check further down can end the wait
            ' on time.
            If Bteb = 0 AndAlso My.Computer.Clock.TickCount - Tempo_iniziale > TimeOutLimit Then
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Timeout_Aspettando_key_off, Str(TimeOutLimit / 1000))
                Exit Sub
            End If
            'GESTIONE ESCE DA PROGRAMMAZIONE
            If ProgrammingForm._escapePressed Then
                ProgrammingForm._escapePressed = False
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Programmazione_interrotta_da_utente, "")
                Exit Sub
            End If
            ' Ateb starts at 0, so on the first pass this condition normally holds at once;
            ' afterwards the display is refreshed about every 500 ms.
            If My.Computer.Clock.TickCount - Ateb > 500 Then 'ogni 500 ms aggiorna il testo visualizzato
                If Not ResetEsplicito Then
                    If tempo_calcolato > 0 Then
                        Gestione_frmStato_Programmazione("SINGLE", MSG_Array(0) & LandaVik.StringModule.Virgolette & NomeOggettoLocale & LandaVik.StringModule.Virgolette)
                        'aggiorna e manda l'eventuale cambiamento del tempo
                        Dim Ateb2 = CLng(Val(TimeLeftCal(TimeLeft, DeviceName)))
                        ' First refresh in which the reading differs from the baseline: records
                        ' when the countdown started and adds the " -> " marker to the displayed
                        ' remaining time.
                        If Bteb = 0 Then
                            If Ateb2 <> tempo_calcolato Then
                                Bteb = My.Computer.Clock.TickCount
                                stringaprec = " -> "
                            End If
                        Else
                            'riduciamo a 5 secondi il tempo rimasto
                            If Ateb2 > 5 Then
                                Dim rate_PreSUM As UInteger
                                rate_PreSUM = CUInt(TimeLeft.Scaling.Ingtobin_X(5, dumplen, False, False))
                                Addres = _communication.IndirizzoSToAssolutoDaContenuto(UseExtendedAddressing, DeviceName, "", "", TimeLeft.FieldContent, dumplen)
                                If Addres.IsOK Then
                                    _communication.WriteCAN_numero_versioni(DeviceName, Addres.ReadOnlyAddressValue, rate_PreSUM, dumplen,
                                                                       _communication.DevIDVAR(DeviceName).LSBMSB)
                                End If
                            End If
                            'qui modifica per far partire il ciclo dopo il tempo ipotizzato
                            If TempodiSpegnimentoIpotizzatoInSec > 0 Then
                                ' Elapsed seconds are measured from the first observed change, not
                                ' from entry. For example, a 30 s hypothesis fails 30 s after the
                                ' countdown moved.
                                If (My.Computer.Clock.TickCount - Bteb) / 1000 > TempodiSpegnimentoIpotizzatoInSec Then
                                    AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off, "")
                                    Exit Sub
                                End If
                            End If

                        End If
                        Gestione_frmStato_Programmazione("APPEND", MSG_Array(1))
                        ' Shows the latest reading, trimmed, followed by the " -> " marker once
                        ' the countdown has started.
                        Gestione_frmStato_Programmazione("APPEND", MSG_Array(Messaggio_TempoRimastoAlloSpegnimento_Index) & Trim(Str(Ateb2) & stringaprec))
                    End If
                End If
                Ateb = My.Computer.Clock.TickCount
            End If
            ' While the device is not yet known to be off, each pass asks for the start address of
            ' its static table. A failed request is taken as the device no longer answering, which
            ' sets both outputs. If OKDevice is already True on entry, this probe is skipped and
            ' only the timeouts or escape end the loop.
            If Not OKDevice Then 'ripete come un cane da guardia
                Addres = _communication.SCO_get_indirizzo_inizio_tab_statica(UseExtendedAddressing, DeviceName, True, True)
                If Not Addres.IsOK Then
                    OKDevice = True : DetectedDeviceCount = 1
                End If
            End If
            If DetectedDeviceCount = 1 Then
                '# In caso di programmazione automatica il messaggio viene visualizzato
                '# anche quando viene effettuato il controllo iniziale in attesa di key-on
                Thread.Sleep(1000)
                Gestione_frmStato_Programmazione("SINGLE", MSG_Array(0) & LandaVik.StringModule.Virgolette & NomeOggettoLocale & LandaVik.StringModule.Virgolette)
                Gestione_frmStato_Programmazione("APPEND", MSG_Array(Messaggio_DeviceSpento_Index))
                Logga("Off", True)
                Exit Sub
            End If
            ' Lets the form process input, including the escape key that sets _escapePressed,
            ' between polls.
            Application.DoEvents()
        Loop
TrattaErrore:
        Filtered_Gestione_MsgBox(owner, "Error: " & Err.Number & " - " & Err.Description, CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle), "Warning!")
        Resume Uscita
        Resume Next
Uscita:
    End Sub
    '***************************************************************************
    ' LoopDiAttesaCommutazioneSuOn_Auto
    ' verifica commutazione quando si da key on, ritorna il numero di device trovati
    ' DetectedDeviceCount = 0 nessun device trovato
    '                       1 ho trovato un device
    '***************************************************************************
    Public Sub LoopDiAttesaCommutazioneSuOn_Auto(ByVal owner As System.Windows.Forms.Form,
                                                 ByRef DetectedDeviceCount As Integer,
                                                 ByVal devicename As String,
                                                 ByRef OKDevice As Boolean,
                                                 ByRef TestIdDevice As Boolean,
                                                 ByRef StatoCorrente_Code() As Integer,
                                                 ByRef StatoCorrente_Text() As String,
                                                 ByVal istruzioni() As Instruction,
                                                 ByVal DeviceNameAux As String)
        ' Waits after key-on for the device's ENQ byte (value 5) and reports it by setting
        ' DetectedDeviceCount to 1 and OKDevice to True. Before waiting, it runs any KEYON-stage
        ' auxiliary-device instructions. It gives up after 50 s by recording error code 26.
        Dim i As Integer
        Dim RxDat3(10) As Integer
        Dim cain2() As VallaLin.ECTCommunicationModule.TipoPacchettoCan
        Dim packet As VallaLin.ECTCommunicationModule.TipoPacchettoCan
        Dim pnro As Integer 'indice sul ciclo che gestisce i vari pacchetti
        Dim pkmax As Integer 'numero massimo di pacchetti nello stack
        Dim Nmax_packet As Integer 'numero massimo pacchetti per buffer di ricezione
        Dim Ateb2 As Long
        Dim pk_acqu As Integer 'numer pacchetti messaggi letto nello stack
        Dim l As Integer
        On Error GoTo TrattaErrore
        extern_ErroreCanUsb = True
        ' A failure in the auxiliary script is recorded as an error, but the wait for the device
        ' still runs.
        If istruzioni.Length > 0 Then
            If Not EseguiIstruzioniSuDispositivoAusiliario(istruzioni, DeviceNameAux, "KEYON") Then
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_OperazioniConDeviceAusiliario, "")
            End If
        End If
        DetectedDeviceCount = 0
        Ateb2 = My.Computer.Clock.TickCount

        Nmax_packet = 1 '1 pacchetto alla volta restituiti (max 1 messaggio)
        ' The array has slots 0 and 1, but only index 1 is filled and read, one packet per pass.
        ReDim cain2(Nmax_packet)

        pkmax = 1
        Do
            PrintBitRateLabel(devicename, ActiveBitRate)
            If ProgrammingForm._escapePressed Then
                ProgrammingForm._escapePressed = False
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Programmazione_interrotta_da_utente, "")
                Exit Sub
            End If
            ' One packet is read per pass; pk_acqu is fixed at 1, so the inner For loop runs once.
            cain2(1) = _communication.SCO_GenericaLetturaPacchettoCan_ker(devicename)
            pk_acqu = 1
            Logga("Numero pacchetti richiesti: " & Str(Nmax_packet) & " ..ricevuti: " & Str(pk_acqu), True)
            For pnro = 1 To pk_acqu
                Logga("Pacchetto: " & Str(pnro), True)
                packet = cain2(pnro)
                i += 1
                ' A non-negative Idr0 marks a received packet; otherwise only the value is logged
                ' and polling continues.
                If packet.Idr0 >= 0 Then
                    Logga(("Idr0 >= 0"), True)

                    ' Copies at most 8 payload bytes into RxDat3 starting at index 1, so RxDat3(1)
                    ' is the first received byte. Bytes beyond the current packet's length keep
                    ' values from earlier packets.
                    For l = 1 To MinOf_Auto(CType(8, Byte), packet.Nbytes)
                        RxDat3(l) = packet.AByte(l - 1)
                        Logga("RB[" & Trim(Str(l)) & "] = " & Hex(RxDat3(l)), False)
                    Next l

                    'Selezione dell'eventuale ID da utilizzare per verificare
                    '   lo stato del dispositivo connesso.
                    If Not TestIdDevice Then
                        If packet.Nbytes = 2 And RxDat3(1) = 5 Then
                            TestIdDevice = True
                        End If
                    Else
                        If packet.Nbytes = 1 And RxDat3(1) = 5 Then
                            TestIdDevice = False
                        End If
                    End If


                    'Verifichiamo se il segnale è ENQ 
                    If Not TestIdDevice Then
                        If Not OKDevice And RxDat3(1) = 5 Then
                            DetectedDeviceCount = 1
                            OKDevice = True
                            Exit For
                        End If
                    Else
                        'Eseguiamo la verifica sull'ID
                        If (_communication.DevIDVAR(devicename).AskBaseCANId_Kernel_IDEFI = RxDat3(2)) Then
                            If Not OKDevice And RxDat3(1) = 5 Then
                                DetectedDeviceCount = 1
                                OKDevice = True
                                Exit For
                            End If
                        End If
                    End If
                    ' Exit For at the detection points skips this check, so the test after the For
                    ' loop is what actually leaves the Do loop.
                    If DetectedDeviceCount = 1 Then Exit Do
                Else
                    Logga("Error. Idr0 =" & Str(packet.Idr0), True)
                End If
            Next pnro
            If DetectedDeviceCount = 1 Then Exit Do
            Application.DoEvents()
            ' Fixed 50-second window measured from entry, independent of the caller.
            If My.Computer.Clock.TickCount - Ateb2 > 50000 Then
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, 26, "")
                Exit Do
            End If
        Loop
Uscita:
        Exit Sub
TrattaErrore:
        Filtered_Gestione_MsgBox(owner, "Error: " & Err.Number & " - " & Err.Description, CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle), "Warning!")
        Resume Uscita
        Resume Next
    End Sub

    '*******************************************************************
    ' LoopDiAttesaACKDopoCancellazioneFlash
    '*******************************************************************
    Public Sub LoopDiAttesaACKDopoCancellazioneFlash_Auto(ByRef DetectedDeviceCount As Integer,
                                                          ByVal devicename As String,
                                                          ByRef OKDevice As Boolean,
                                                          TestIdDevice As Boolean,
                                                          ByRef StatoCorrente_Code() As Integer,
                                                          ByRef StatoCorrente_Text() As String,
                                                          ByRef Reload As Boolean)

        ' Waits for the device's reply after a flash erase. The wait has no timeout and ends only
        ' on escape, on an accepted reply, or on an unexpected first byte. A reply of 6 is logged
        ' as ACK. The error constant
        ' ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri is also accepted as ACK
        ' and sets Reload so the caller can repeat the load.
        Dim rrin As Integer
        Dim RxDat(10) As Integer
        Dim cain As VallaLin.ECTCommunicationModule.TipoPacchettoCan
        ' Reload is cleared first so that only a reply seen in this call can request a reload.
        Reload = False
        Do
            If ProgrammingForm._escapePressed Then
                ProgrammingForm._escapePressed = False
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Programmazione_interrotta_da_utente, "")
                Exit Sub
            End If
            cain = _communication.SCO_GenericaLetturaPacchettoCan_ker(devicename)
            Logga("idr0=" & Str(cain.Idr0) & " idr1=" & Str(cain.Idr1) & " idr2=" & Str(cain.Idr2), True)
            If cain.Idr0 >= 0 Then 'c'e' un messaggio in ingresso"
                Logga("len=" & Str(cain.Nbytes), True)

                ' Up to 8 bytes are copied 1-based into RxDat, so RxDat(1) is the reply code and
                ' RxDat(2) the ID byte checked below.
                For rrin = 1 To MinOf_Auto(CType(8, Byte), cain.Nbytes)
                    RxDat(rrin) = cain.AByte(rrin - 1)
                    Logga("[" & Trim(Str(rrin - 1)) & "] 0x" & Hex(RxDat(rrin)), True)
                Next rrin

                ' Packets are considered only while the device is not yet acknowledged, and, when
                ' ID checking is on, only if byte 2 equals the kernel CAN ID. Packets failing this
                ' filter are ignored and polling continues.
                If Not OKDevice AndAlso (Not TestIdDevice Or
                    (_communication.DevIDVAR(devicename).AskBaseCANId_Kernel_IDEFI = RxDat(2))) Then
                    If (RxDat(1) = 6) Then
                        DetectedDeviceCount = 1
                        OKDevice = True
                        Logga("Ricevuto ACK", True)
                    ElseIf (RxDat(1) = ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri) Then
                        DetectedDeviceCount = 1
                        OKDevice = True
                        Logga("RICEVUTO ACK HC08", True)
                        Reload = True
                    Else
                        If RxDat(1) = ERRORE_Errore_di_Checksum Then
                            Logga("Ricevuto NACK", True)
                        End If
                        ' An ENQ (5) is skipped as a leftover announcement. Any other unaccepted
                        ' code, including the checksum-error NACK, ends the wait with
                        ' DetectedDeviceCount and OKDevice unchanged, so the caller sees no
                        ' acknowledgement.
                        If RxDat(1) <> 5 Then
                            Exit Do
                        End If
                    End If
                End If
                If DetectedDeviceCount = 1 Then Exit Do
            End If
            Application.DoEvents()
        Loop
    End Sub

    Public Sub LoopDiAttesaCheckSumDopoSendFirmware(ByVal CheckSum As Integer,
                                                    ByVal devicename As String,
                                                    ByRef StatoCorrente_Code() As Integer,
                                                    ByRef StatoCorrente_Text() As String,
                                                    ByVal TimeOutLimit_mSec As Integer,
                                                    ByVal AllowRetry As Boolean,
                                                    ByRef ReLoadDaCheckSum As Boolean)

        ' Waits up to TimeOutLimit_mSec for the device to return the firmware checksum and
        ' compares it with CheckSum. A 2-byte reply is compared directly, and a 3-byte reply must
        ' also carry the kernel CAN ID in its third byte. A single-byte retry code sets
        ' ReLoadDaCheckSum when AllowRetry is True, and a single byte 21 is recorded as a NACK
        ' error. All exits jump to chkfine, which may add a generic timeout error.
        Dim rrin As Integer
        Dim RxDat(10) As Integer
        Dim valore_letto_al_bus As Long
        Dim ElapsedTime As Integer
        Dim LastETval As Integer
        Dim chks_arrived As Boolean

        ' Being a constant True, the ID test on 3-byte replies is always applied.
        Const OBJ_DEV_TYPE = True
        Dim cain2(1) As VallaLin.ECTCommunicationModule.TipoPacchettoCan
        Dim pnro, nspacchieff As Integer 'indice sul ciclo che gestisce i vari pacchetti
        Dim time_iniziale As Double

        ReLoadDaCheckSum = False

        Logga("CheckSum calcolata=" & Str(CheckSum), True)
        time_iniziale = My.Computer.Clock.TickCount
        Do
            PrintBitRateLabel(devicename, ActiveBitRate)
            If ProgrammingForm._escapePressed Then
                ProgrammingForm._escapePressed = False
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Programmazione_interrotta_da_utente, "")
                Exit Do
            End If
            cain2(1) = _communication.SCO_GenericaLetturaPacchettoCan_ker(devicename)
            nspacchieff = 1
            Logga("Numero pacchetti ricevuti: " & Str(nspacchieff), True)
            For pnro = 1 To nspacchieff
                Logga("Pacchetto: " & Str(pnro), True)
                Logga(" idr0=" & Str(cain2(pnro).Idr0) & " idr1=" & Str(cain2(pnro).Idr1) & " idr2=" & Str(cain2(pnro).Idr2), True)
                If cain2(pnro).Idr0 >= 0 Then 'c'e' un messaggio in ingresso"
                    Logga(" len=" & Str(cain2(pnro).Nbytes), True)

                    For rrin = 1 To cain2(pnro).Nbytes
                        RxDat(rrin) = cain2(pnro).AByte(rrin - 1)
                        Logga(" [" & Trim(Str(rrin - 1)) & "] 0x" & Hex(RxDat(rrin)), True)
                    Next rrin

                    ' With retries disallowed, the retry code ends the wait with neither a match
                    ' nor ReLoadDaCheckSum set, so chkfine may record the timeout error.
                    If cain2(pnro).Nbytes = 1 And RxDat(1) = ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri Then
                        If Not AllowRetry Then
                            GoTo chkfine
                        End If
                        Logga("Ricevuto ACK HC08", True)

                        ReLoadDaCheckSum = True
                        GoTo chkfine
                    ElseIf cain2(pnro).Nbytes = 1 And RxDat(1) = 21 Then
                        Dim errva As String
                        errva = ""
                        AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_Ricevuto_NACK, errva)
                        Logga("Ricevuto NACK", True)
                        GoTo chkfine

                    Else
                        ' Builds the received value from the first two bytes, high byte first. For
                        ' example, 0x12 and 0x34 give 18*256+52 = 4660.
                        valore_letto_al_bus = RxDat(1)
                        valore_letto_al_bus = valore_letto_al_bus * 256
                        valore_letto_al_bus = valore_letto_al_bus + RxDat(2)
                        Logga("CheckSum ricevuta=" & Str(valore_letto_al_bus), True)
                        ' Mismatches and odd lengths only become errors after the time limit.
                        ' Before that, the loop reads another packet and waits for a later,
                        ' correct reply.
                        Select Case cain2(pnro).Nbytes
                        Case 0
                            If My.Computer.Clock.TickCount - time_iniziale > TimeOutLimit_mSec Then
                                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Time_Out_Nessun_Checksum_ricevuto, "")
                                GoTo chkfine
                            End If
                        Case 2
                            If valore_letto_al_bus = CheckSum Then
                                chks_arrived = True
                                GoTo chkfine
                            Else
                                If My.Computer.Clock.TickCount - time_iniziale > TimeOutLimit_mSec Then
                                    AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_di_Checksum, "")
                                    GoTo chkfine
                                End If
                            End If
                        Case 3
                            If valore_letto_al_bus = CheckSum Then
                                'il terzo byte deve corrispondere all'ID del dispositivo
                                If OBJ_DEV_TYPE = True Then
                                    ' With one packet per pass, Continue For ends the inner loop,
                                    ' so a checksum carrying another device's ID is ignored and
                                    ' polling continues.
                                    If Not (_communication.DevIDVAR(devicename).AskBaseCANId_Kernel_IDEFI = RxDat(3)) Then Continue For
                                End If
                                chks_arrived = True
                                GoTo chkfine
                            Else
                                If My.Computer.Clock.TickCount - time_iniziale > TimeOutLimit_mSec Then
                                    AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, Programming.ERRORE_Errore_di_Checksum, "")
                                    GoTo chkfine
                                End If
                            End If
                        Case Else
                            If My.Computer.Clock.TickCount - time_iniziale > TimeOutLimit_mSec Then
                                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, Programming.ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri, " (" & Trim(Str(cain2(pnro).Nbytes)) & ")")
                                GoTo chkfine
                            End If
                        End Select
                    End If

                Else
                    If My.Computer.Clock.TickCount - time_iniziale > TimeOutLimit_mSec Then
                        AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Time_Out_Nessun_Checksum_ricevuto, "")
                        GoTo chkfine
                    End If
                End If
            Next pnro

            ' Remaining whole seconds, rounded by CInt. For example, a 10000 ms limit after 3400
            ' ms gives 6.6, shown as 7. The label is rewritten only when this number changes.
            ElapsedTime = CInt((TimeOutLimit_mSec - (My.Computer.Clock.TickCount - time_iniziale)) / 1000)
            If ElapsedTime <> LastETval Then Gestione_frmStato_Programmazione("SINGLE", Trim(Str(ElapsedTime)))
            LastETval = ElapsedTime

        Loop While My.Computer.Clock.TickCount - time_iniziale < TimeOutLimit_mSec
chkfine:
        ' A matching checksum or a granted retry skips this. Otherwise the timeout error is
        ' recorded only when StatoCorrente_Code's upper bound is still 0.
        If Not chks_arrived Then
            If Not ReLoadDaCheckSum Then
                If UBound(StatoCorrente_Code) = 0 Then
                    AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Time_Out_Nessun_Checksum_ricevuto, "")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the smaller byte, returning b when the two are equal. Used to cap copied payload
    ''' lengths at 8.
    ''' </summary>
    Public Function MinOf_Auto(ByRef A As Byte, ByRef b As Byte) As Byte
        If (A < b) Then
            MinOf_Auto = A
        Else
            MinOf_Auto = b
        End If
    End Function
    '***************************************************************************
    ' questa routine aggiorna il lab per il time left al forno.
    '***************************************************************************
    Public Function TimeLeftCal(ByRef TimeLeft As VallaLin.SyneBex.TimeLeftType, ByVal DeviceName As String) As String
        ' Reads the time-left field from the device and converts the raw value through the field's
        ' scaling, formatted with one decimal. It returns "-1" when the field is empty or its
        ' address does not resolve, and callers turn the string into a number with Val.
        Dim modo_valore_adr_letto_del_ECTCommLibrary As Integer
        If TimeLeft.FieldContent = "" Then
            TimeLeftCal = "-1"
        Else
            Dim A = _communication.IndirizzoSToAssolutoDaContenuto(UseExtendedAddressing, DeviceName, "", "", TimeLeft.FieldContent, modo_valore_adr_letto_del_ECTCommLibrary)
            If A.IsOK Then
                TimeLeftCal = StringModule.NUM_to_STRINGA_decimali(TimeLeft.Scaling.BintoingDouble_X(A.ReadOnlyAddressValue(), modo_valore_adr_letto_del_ECTCommLibrary, False), 1)
            Else
                TimeLeftCal = "-1"
            End If
        End If
    End Function
    ''' <summary>
    ''' Left-pads with zeros to exactly zeri characters. For example, 42 with 5 gives "00042", and a
    ''' longer number keeps only its rightmost digits, so 123456 with 3 gives "456".
    ''' </summary>
    Function StriZeri(ByVal VALORE As Long, ByVal zeri As Short) As String
        'converte un numero in stringa completandola di zeri in testa fino a raggiungere
        ' la dimensione richiesta
        ' la dimensione richiesta è indicata nella vaiabile zeri
        Return Right(New String("0"c, CInt(zeri)) & Trim(Str(VALORE)), CInt(zeri))
    End Function
    ''' <summary>
    ''' Fills indices 1 to 12 with English month abbreviations; index 0 is not set.
    ''' </summary>
    Public Sub InizializzaMesiInglesi()
        MeseInglese(12) = "Dec"
        MeseInglese(11) = "Nov"
        MeseInglese(10) = "Oct"
        MeseInglese(9) = "Sep"
        MeseInglese(8) = "Aug"
        MeseInglese(7) = "Jul"
        MeseInglese(6) = "Jun"
        MeseInglese(5) = "May"
        MeseInglese(4) = "Apr"
        MeseInglese(3) = "Mar"
        MeseInglese(2) = "Feb"
        MeseInglese(1) = "Jan"
    End Sub
    Public Sub Resetta(ByVal DeviceName As String, ByVal ResetVar As VallaLin.SyneBex.ResetType)
        ' Sends the reset command value to the address given by the reset definition.
        ' GetOfflineAddressFromContent splits the content into either a symbolic address (ad) or a
        ' numeric one (val).
        Dim ResetAddress = ResetVar.Command_Generic_Address_Content
        Dim ad As String = ""
        Dim val As ULong
        Dim offs As Long = -1
        Call ECTDeviceFunctions.GetOfflineAddressFromContent(ResetAddress, ad, val, offs)
        ' A symbolic address takes precedence. Because val is unsigned, the numeric write runs
        ' whenever ad is empty, using the command's byte count and the device's byte order.
        If ad <> "" Then
            _communication.SCO_WriteCAN_St_Versioni(UseExtendedAddressing, DeviceName, ad, ResetVar.Command_Value)
        ElseIf val >= 0 Then
            _communication.WriteCAN_numero_versioni(DeviceName, val, ResetVar.Command_Value, ResetVar.Command_ABS_Bytes, _communication.DevIDVAR(DeviceName).LSBMSB)
        End If
    End Sub

    Public Sub Logga(ByVal stringa As String, ByVal timeflag As Boolean)
        ' Appends a line to EC.log in the log folder only when extern_logFlag is set.
        Dim systm As SYSTEMTIME
        Dim tstamp As String = ""
        If extern_logFlag Then
            If timeflag Then
                ' The timestamp has minutes, seconds and milliseconds but no hour, for example
                ' "07.23.045 ".
                GetLocalTime(systm)
                tstamp = systm.wMinute.ToString("00") & "." & systm.wSecond.ToString("00") & "." & systm.wMilliseconds.ToString("000") & " "
            End If
            ' File number 5 is opened in append mode, written, and closed on every call, so each
            ' line is on disk before the call returns.
            FileOpen(5, Folders.Directory_Log_File_ECT & "\EC.log", OpenMode.Append)
            PrintLine(5, tstamp & stringa)
            FileClose(5)
        End If
    End Sub

    Public Function EseguiIstruzioniSuDispositivoAusiliario(ByVal istruzioni() As Instruction, AuxDeviceName As String, Stage As String) As Boolean
        ' Runs the script instructions whose Stage matches case-insensitively, in array order.
        ' "write" stores one byte at an address on the auxiliary device, "pause" waits, and
        ' "readInLoop" polls one byte until it equals the expected value. The result is False if a
        ' readInLoop times out or escape is pressed, otherwise True.
        Dim valoreCorrente As ULong
        Dim CibleAddress As New AddressS
        Dim ArrayBytes(-1) As Byte
        Dim i As Integer
        Dim Fatto As Boolean = True
        Const ABS_modeScriptAux = True
        For i = 0 To UBound(istruzioni)
            If LCase(istruzioni(i).Stage) = LCase(Stage) Then
                Select Case istruzioni(i).CommandID.ToLower
                Case "write".ToLower
                    ' Only instructions whose first parameter is AUXILIARYDEVICE act: parameter 1
                    ' is the address content and parameter 2 is the byte to write or expect.
                    If UCase(istruzioni(i).Parameters(0)) = "AUXILIARYDEVICE" Then
                        CibleAddress = _communication.IndirizzoSToAssolutoDaContenuto(ABS_modeScriptAux, AuxDeviceName, "", "", istruzioni(i).Parameters(1), Nothing)
                        ' The array gets slots 0 and 1, with the value placed in index 1; the
                        ' write call is given 1 and 1 for that layout.
                        ReDim ArrayBytes(1)
                        ArrayBytes(1) = CType(istruzioni(i).Parameters(2), Byte)
                        _communication.SCO_WriteCAN_ArrayBytes_Versioni(AuxDeviceName, CibleAddress.ReadOnlyAddressValue, ArrayBytes, 1, 1)
                    End If
                Case "pause".ToLower
                    TimeModule.msPause(CInt(istruzioni(i).Parameters(0)))
                Case "readInLoop".ToLower
                    If UCase(istruzioni(i).Parameters(0)) = "AUXILIARYDEVICE" Then
                        Dim CibleAddressAux = New AddressS
                        CibleAddressAux = _communication.IndirizzoSToAssolutoDaContenuto(ABS_modeScriptAux, AuxDeviceName, "", "", istruzioni(i).Parameters(1), Nothing)

                        Dim ValueATrovare As Byte = CByte(istruzioni(i).Parameters(2))
                        ' The elapsed time compared with this value is a tick-count difference in
                        ' milliseconds, so parameter 3 is compared as a millisecond count.
                        Dim TimeOutSec As Long = CLng(istruzioni(i).Parameters(3))


                        Dim Ateb2 As Long = My.Computer.Clock.TickCount


                        Do
                            If ProgrammingForm._escapePressed Then
                                ProgrammingForm._escapePressed = False
                                ' Leaving early returns the function's default value, False, so an
                                ' escape is reported as failure.
                                Exit Function
                            End If
                            ' A read that fails is not an error by itself; polling continues until
                            ' the value appears or the time runs out.
                            If _communication.SCO_get_valore_da_indirizzo_assoluto(ABS_modeScriptAux, AuxDeviceName, CibleAddressAux.ReadOnlyAddressValue, 1, valoreCorrente) Then
                                If valoreCorrente = ValueATrovare Then Exit Do
                            End If
                            Application.DoEvents()

                            If My.Computer.Clock.TickCount - Ateb2 > TimeOutSec Then
                                Fatto = False
                                Exit Do
                            End If
                        Loop
                        ' After a timeout, the remaining instructions are not executed.
                        If Not Fatto Then Exit For
                    End If
                End Select
            End If
        Next

        Return Fatto
    End Function
    Public Sub MostraProgresso(Title1 As String, Title2 As String)
        ' Sets both titles and clears the status text, then lets the form repaint before bringing
        ' it to the front.
        ProgrammingForm.Title1.Text = Title1
        ProgrammingForm.Title2.Text = Title2
        ProgrammingForm.TestoStato.Text = ""
        Application.DoEvents()
        ProgrammingForm.BringToFront()
    End Sub

End Class
End Namespace
