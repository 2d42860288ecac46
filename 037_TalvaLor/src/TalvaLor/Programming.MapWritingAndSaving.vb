' Writes a calibration table from the PC into a device's memory and, optionally, writes a 32-byte
' protection code that carries an 8-character password. It also offers entry points that save
' firmware or map data to file. SendMapFromPCToECU locks the communication server, shows a
' progress form and makes the data buffer 1-based. It then hands the buffer to
' ScritturaMemoriaAPagine, which writes it page by page and reads each chunk back to check it. The
' lock and the progress form are released at the end. The save functions only prepare arguments
' and delegate to Salva_NK.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports GallaNor
Imports LandaVik

Namespace TalvaLor
Partial Public Class Programming
    Implements IDisposable

#Region "Dims"
#End Region

#Region "PROGRAMMING ERRORS"
    'Programming Errors

#End Region

#Region "Scrittura mappa su device"        'da programma principale

    ''' <summary>
    ''' Returns NoError only when the table write, and the protection-code write if one is
    ''' attempted, both end with errore equal to Messaggio_TrasmissioneOk_Index. Every other outcome
    ''' yields a specific error code, or UnableToWriteCalibrationData by default.
    ''' </summary>
    Public Function SendMapFromPCToECU(owner As Form,
                                       silent As Boolean,
                                       ByRef CalibrationHybridData As GallaNor.HybridData,
                                       NomeFileCalibrazioneOriginale As String,
                                       DeviceName As String,
                                       IndirizzoAssolutoInizioTabSelezionata As GallaNor.AddressS,
                                       LunghezzaMassimaTabella As Long,
                                       IndirizzoAssolutoWw As GallaNor.AddressS,
                                       Pagesize As Integer,
                                       Intervalloms As Double,
                                       PausaFLAG As Boolean) As MEMORYINTERFACEERRORS_enum
        Dim annullato As Boolean
        Dim errcount As Integer
        Dim pausa As Double
        ' Default result, kept on any path that fails without choosing a more specific code.
        Dim risultato As MEMORYINTERFACEERRORS_enum = MEMORYINTERFACEERRORS_enum.UnableToWriteCalibrationData
        Dim indiceByte As Short
        Dim bufferLettura(10) As Byte
        Dim password As String
        Dim indice As Integer
        Dim indirizzoWw As ULong
        Dim errore As Short
        ' Holds the 32-byte protection code in indices 0..31, filled mostly with random bytes;
        ' password characters, keys and a checksum byte are placed at fixed positions.
        Dim codice(32) As Short
        ' Keys live in indices 1..8 to match the 1-based Mid positions of the password.
        Dim chiavi(8) As Short
        Dim checksum As Short
        ' Write buffer for SCO_WriteCAN_ArrayBytes_Versioni, used 1-based with start index 1 and
        ' four bytes.
        Dim bufferScrittura(7) As Byte

        ' An invalid table start address fails the call before the server is locked, so no unlock
        ' is needed on this path.
        If Not IndirizzoAssolutoInizioTabSelezionata.IsOK() Then
            risultato = MEMORYINTERFACEERRORS_enum.UnableToGetCalibrationAddress
        ElseIf _communication.SCO_Client_LockForMe() <> 1 Then
            risultato = MEMORYINTERFACEERRORS_enum.UnableToLockCommunicationServer
        Else
            _progressBar = New IxneLor.BarForm("")
            _progressBar.Show()
            _progressBar.Refresh()
            ' The pause between pages is applied only when PausaFLAG is set; otherwise it stays 0
            ' and is only shown in the status text.
            If PausaFLAG Then
                pausa = Intervalloms
            End If
            ' errore starts at the success index, so a path that skips the write loops still
            ' counts as successful.
            errore = Messaggio_TrasmissioneOk_Index
            ' Probes the device by reading the static table start address; the result is only
            ' checked for validity and is not used afterwards.
            If Not _communication.SCO_get_indirizzo_inizio_tab_statica(UseExtendedAddressing, DeviceName, False, True).IsOK() Then
                If Not silent Then
                    _communication.MessaggioProblemaComunicazione(DeviceName, _commonMenu, CommErrorCode, "", False)
                End If
                risultato = MEMORYINTERFACEERRORS_enum.CommunicationError
            Else
                Dim lunghezza As ULong = CULng(LunghezzaMassimaTabella)
                ' Floating-point and integer division differ only when Pagesize does not divide
                ' the length exactly. For example, 100 and 16 give 6.25 and 6, so the length is
                ' rounded up to 112.
                If lunghezza / Pagesize <> lunghezza \ Pagesize Then
                    lunghezza = CULng((lunghezza \ Pagesize + 1) * Pagesize)
                End If
                ' The cap is applied after rounding up, so the final length never exceeds
                ' LunghezzaMassimaTabella. In the example above, 112 is cut back to 100 and the
                ' last partial page is handled by the tail logic in ScritturaMemoriaAPagine.
                If lunghezza > LunghezzaMassimaTabella Then
                    lunghezza = CULng(LunghezzaMassimaTabella)
                End If
                _progressBar.SetMax(CInt(lunghezza), False)
                _progressBar.MyMessageVisibility(True)
                _progressBar.SetMessage(GetMessaggio_frmStato(2, 0, Virgolette() & Path.GetFileName(NomeFileCalibrazioneOriginale) & Virgolette()))
                Application.DoEvents()

                'il buffer da trasmettere ha base 1
                Dim bufferDati As Byte() = CalibrationHybridData.Buffer
                ' Grows the array to lunghezza+1 elements so that index lunghezza exists for the
                ' 1-based layout.
                ReDim Preserve bufferDati(CInt(lunghezza))
                Dim indiceSpostamento As Integer
                ' Moves each byte up by one slot, walking downwards so that no byte is overwritten
                ' before it is moved; element 0 is then unused, as ScritturaMemoriaAPagine
                ' expects.
                For indiceSpostamento = CInt(lunghezza - 1) To 0 Step -1
                    bufferDati(indiceSpostamento + 1) = bufferDati(indiceSpostamento)
                Next

                ' Passes the same address as both calibration start and area start, so the
                ' alignment offset there is 0 and writing begins directly with whole pages.
                If ScritturaMemoriaAPagine(_progressBar, DeviceName, IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), lunghezza, bufferDati, PausaFLAG, pausa, Pagesize, Path.GetFileName(NomeFileCalibrazioneOriginale), errcount, errore, Nothing, 0) Then
                    If _progressBar IsNot Nothing Then
                        _progressBar.SetMessage(GetMessaggio_frmStato(2, 0, Virgolette() & Path.GetFileName(NomeFileCalibrazioneOriginale) & Virgolette() & vbCrLf & "P:" & Str(pausa) & " Err:" & Str(errcount)))
                        Application.DoEvents()
                    End If
                    ' Waits one second after the table write, before the protection step or the
                    ' final status.
                    msPause(1000)
                    ' The protection code is written only when a valid Ww address was supplied;
                    ' otherwise the method just refreshes and waits.
                    If IndirizzoAssolutoWw.IsOK() Then
                        errcount = 0
                        ' In silent mode, and when the user enters nothing or cancels, a fixed
                        ' default password is used without prompting.
                        If silent Then
                            password = "CHANGEME"
                        Else
                            ' The progress form is hidden while the input dialogs are open and
                            ' shown again after the loop ends.
                            _progressBar.Visible = False
                            Do
                                Dim parametriInput(-1) As String
                                Dim testoInserito As String = Trim(Filtered_Gestione_InputBox(owner, _applicationMenu, _commonMenu, LanguageCode, 2, parametriInput, "", "", annullato, True))
                                If testoInserito = "" Or annullato Then
                                    password = "CHANGEME"
                                    Exit Do
                                End If
                                ' Entries longer than 8 characters are rejected with message 28
                                ' and the prompt repeats.
                                If Len(testoInserito) > 8 Then
                                    Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 28, Nothing)
                                Else
                                    ' Pads with spaces and truncates to exactly 8 characters, then
                                    ' uppercases, so each of the 8 Mid calls below always finds a
                                    ' character.
                                    password = UCase(Left(testoInserito & Space(8), 8))
                                    Dim conferma As String
                                    Do
                                        Dim parametriConferma(-1) As String
                                        conferma = Trim(Filtered_Gestione_InputBox(owner, _applicationMenu, _commonMenu, LanguageCode, 8, parametriConferma, "", "", annullato, True))
                                        ' The confirmation is asked again until it fits in 8
                                        ' characters; a cancelled confirmation returns an empty
                                        ' string, which passes this check.
                                        If Len(conferma) <= 8 Then
                                            Exit Do
                                        End If
                                        Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 28, Nothing)
                                    Loop
                                    ' Normalised the same way as the password so both are compared
                                    ' in the same form; a mismatch shows message 29 and restarts
                                    ' from the first prompt.
                                    conferma = UCase(Left(conferma & Space(8), 8))
                                    If conferma <> password Then
                                        Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 29, Nothing)
                                    End If
                                    If conferma = password Then
                                        Exit Do
                                    End If
                                End If
                            Loop
                            _progressBar.Visible = True
                        End If

                        ' Draws 41 cryptographic random bytes. Indices 0..31 seed the code and
                        ' 33..40 become the eight keys; index 32 is not used.
                        Dim bytesCasuali(40) As Byte
                        Using generatore As RandomNumberGenerator = RandomNumberGenerator.Create()
                            generatore.GetBytes(bytesCasuali)
                        End Using
                        checksum = 0
                        For indice = 0 To 31
                            codice(indice) = bytesCasuali(indice)
                        Next
                        ' checksum starts as the sum of the eight keys, each 0..255, so the Short
                        ' cannot overflow.
                        For indice = 1 To 8
                            chiavi(indice) = bytesCasuali(32 + indice)
                            checksum += chiavi(indice)
                        Next
                        ' Each password character is XORed with its key and stored at a scattered
                        ' position in the code. Its value is added to the checksum, so the
                        ' checksum covers the keys plus the eight encoded characters.
                        codice(27) = CShort(ASCASCII(Mid(password, 1, 1)) Xor chiavi(1))
                        checksum += codice(27)
                        codice(4) = CShort(ASCASCII(Mid(password, 2, 1)) Xor chiavi(2))
                        checksum += codice(4)
                        codice(17) = CShort(ASCASCII(Mid(password, 3, 1)) Xor chiavi(3))
                        checksum += codice(17)
                        codice(23) = CShort(ASCASCII(Mid(password, 4, 1)) Xor chiavi(4))
                        checksum += codice(23)
                        codice(7) = CShort(ASCASCII(Mid(password, 5, 1)) Xor chiavi(5))
                        checksum += codice(7)
                        codice(30) = CShort(ASCASCII(Mid(password, 6, 1)) Xor chiavi(6))
                        checksum += codice(30)
                        codice(18) = CShort(ASCASCII(Mid(password, 7, 1)) Xor chiavi(7))
                        checksum += codice(18)
                        codice(15) = CShort(ASCASCII(Mid(password, 8, 1)) Xor chiavi(8))
                        checksum += codice(15)
                        ' The keys are copied into other fixed positions, which do not overlap the
                        ' positions used for the encoded characters.
                        codice(1) = chiavi(1)
                        codice(26) = chiavi(2)
                        codice(10) = chiavi(3)
                        codice(31) = chiavi(4)
                        codice(19) = chiavi(5)
                        codice(3) = chiavi(6)
                        codice(21) = chiavi(7)
                        codice(16) = chiavi(8)
                        ' Stores the low byte of the checksum, inverted. For example, a checksum
                        ' of 0x1234 keeps 0x34 and stores 0xCB.
                        codice(13) = CShort((checksum And 255) Xor 255)

                        indirizzoWw = IndirizzoAssolutoWw.ReadOnlyAddressValue()
                        indice = 0
                        errcount = 0
                        _progressBar.MyNumberVisibility(False)
                        _progressBar.SetMessage(GetMessaggio_frmStato(2, 4, "") & vbCrLf & GetMessaggio_frmStato(2, 3, " ...") & vbCrLf & GetMessaggio_frmStato(2, 2, ""))
                        ' Sends the code in eight 4-byte blocks starting at the Ww address. Each
                        ' block is read back after 150 ms and compared before the loop moves on.
                        Do
                            'ESC premuto
                            If (GetKeyState(27) And &H8000) <> 0 Then
                                errore = 11
                                Exit Do
                            End If
                            bufferScrittura(1) = CByte(codice(indice))
                            bufferScrittura(2) = CByte(codice(indice + 1))
                            bufferScrittura(3) = CByte(codice(indice + 2))
                            bufferScrittura(4) = CByte(codice(indice + 3))
                            _communication.SCO_WriteCAN_ArrayBytes_Versioni(DeviceName, indirizzoWw, bufferScrittura, 1, 4)
                            msPause(150)
                            _communication.SCO_ReadCAN_ArrayBytes_Versioni(UseExtendedAddressing, DeviceName, indirizzoWw, bufferLettura, 4)
                            ' Copies the 1-based read buffer into a separate 1-based array for the
                            ' comparison.
                            Dim letti(4) As Byte
                            For indiceByte = 1 To 4
                                letti(indiceByte) = bufferLettura(indiceByte)
                            Next
                            ' On a mismatch the same block is resent without advancing. The loop
                            ' allows up to 20 consecutive retries, and the 21st failure ends it
                            ' with error 15.
                            If codice(indice) <> letti(1) Or codice(indice + 1) <> letti(2) Or codice(indice + 2) <> letti(3) Or codice(indice + 3) <> letti(4) Then
                                errcount += 1
                                If errcount <= 20 Then
                                    Continue Do
                                End If
                                If Len(password) > 0 Then
                                    errore = 15
                                End If
                                Exit Do
                            End If
                            ' A verified block resets the retry count, so the limit of 20 applies
                            ' to each block separately.
                            errcount = 0
                            indice += 4
                            indirizzoWw += 4
                        Loop While indice < 32
                    Else
                        _progressBar.Refresh()
                        msPause(1000)
                    End If
                End If
                ' Shows the final message for whatever code errore holds, either success or the
                ' first error that stopped a loop.
                _progressBar.SetMessage(GetMessaggio_frmStato(2, errore, ""))
                ' On error the progress form is enabled and stays open until the user escapes from
                ' it or 10 seconds pass.
                If errore <> 0 And Not (errore = Messaggio_TrasmissioneOk_Index) Then
                    _progressBar.SetMessage(GetMessaggio_frmStato(2, errore, "") & vbCrLf & GetMessaggio_frmStato(2, 2, ""))
                    ' Only the timeout error also raises the general communication-problem
                    ' message.
                    If errore = ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati Then
                        _communication.MessaggioProblemaComunicazione(DeviceName, _commonMenu, CommErrorCode, "", False)
                    End If
                    _progressBar.Abilitazione(True)
                    Dim cronometro As New Stopwatch
                    cronometro.Start()
                    Do While Not _progressBar.EscapeInProgressBar
                        Application.DoEvents()
                        If cronometro.ElapsedMilliseconds > 10000 Then
                            Exit Do
                        End If
                    Loop
                    ' If risultato is still zero here, it is forced to
                    ' UnableToWriteCalibrationData so that a failed write is never reported as 0.
                    If risultato = 0 Then
                        risultato = MEMORYINTERFACEERRORS_enum.UnableToWriteCalibrationData
                    End If
                Else
                    risultato = MEMORYINTERFACEERRORS_enum.NoError
                End If
            End If
            ' These steps run only on the branch that obtained the lock, pairing
            ' SCO_Client_LockForMe with SCO_Client_UnLockForMe.
            _progressBar.Close()
            _progressBar.Dispose()
            _progressBar = Nothing
            _communication.SCO_Client_UnLockForMe()
        End If
        Return risultato
    End Function

    ''' <summary>
    ''' Writes Lent bytes from a 1-based buffer and verifies each chunk by reading it back. A chunk
    ''' that does not match is resent. It returns True only when all bytes are written and the last
    ''' verification succeeded.
    ''' </summary>
    Public Function ScritturaMemoriaAPagine(ProgramInterfaceCalibrationObject As IxneLor.BarForm,
                                            devicename As String,
                                            IndirizzoInizioCalibrazione As ULong,
                                            IndirizzoAssolutoInizioArea As ULong,
                                            Lent As ULong,
                                            tabletosend_1_based As Byte(),
                                            Pausaflag As Boolean,
                                            PausaMilli As Double,
                                            PageSize As Integer,
                                            NomeFileCalibrazioneOriginaleSenzaPercorso As String,
                                            ByRef errcount As Integer,
                                            ByRef errore As Int16,
                                            Optional ByRef ChangedBufferInfo As GallaNor.EvneZa.ModifiedByteInfo() = Nothing,
                                            Optional ChangedBufferInfoOffset As Integer = 0) As Boolean
        'descrizione
        '             IndirizzoInizioCalibrazione, usato per calcolare l'allineamento alla pagina
        '             IndirizzoAssolutoInizioArea, sorgente da cui leggere i dati da trasferire 
        '             Lent, dimensione area dati da trasferire
        '             PageSize, dimensione della pagina
        '             tabletosend_1_based, offset 1 
        'Se  ProgramInterfaceCalibrationObject è = nothing tutte le referenze che usano questo sono ignorate
        Dim IndirizzoProgrammazione As ULong
        ' Count of verified bytes; it indexes the source buffer during verification and advances
        ' only after a chunk matches.
        Dim doneindex As Integer
        Dim misura As Integer
        Dim j As Integer
        Dim Descalo As Integer
        ' True here marks a failed verification; False means the chunk matched and the write may
        ' advance.
        Dim OperazioneRiuscita As Boolean

        Dim msgESM(0 To 7) As Byte
        Dim Buffer1_based_per_comunicazione(0 To 10) As Byte   'buffer di appoggio per comunicazione CAN

        IndirizzoProgrammazione = IndirizzoAssolutoInizioArea
        Dim ByteTrans As Integer
        ByteTrans = 0
        doneindex = 0

        ' Sets how often the progress display is updated, based on the total length.
        Dim ByteToSendInESM As Integer   'per area esm lunghezza default dipende da tipo firmware...
        Dim limite As ULong = Lent
        ' Lent 700 gives 128, Lent 300 gives 32 and Lent 200 gives 16, and anything shorter uses
        ' one page.
        If limite >= 640 Then
            ByteToSendInESM = 128
        ElseIf limite >= 256 Then
            ByteToSendInESM = 32
        ElseIf limite >= 128 Then
            ByteToSendInESM = 16
        Else
            ByteToSendInESM = PageSize
        End If
        If ByteToSendInESM < PageSize Then ByteToSendInESM = PageSize
        ' Rounds to a multiple of PageSize, with CInt using banker's rounding. For example, 128
        ' with PageSize 48 gives 2.67, which becomes 3 pages, or 144.
        ByteToSendInESM = CInt(ByteToSendInESM / PageSize) * PageSize
        ' A zero granularity would make the later Mod fail, so the function returns False before
        ' sending anything.
        If ByteToSendInESM = 0 Then
            Return False
        End If

        errcount = 0
        misura = PageSize

        Dim residuooffset_al_multiplo_pagina As Integer = 0
        ' Counts the bytes left before the next page boundary, relative to the calibration start.
        ' For example, an offset of 5 with PageSize 16 gives 11 single-byte writes before full
        ' pages begin; an aligned offset gives 0.
        residuooffset_al_multiplo_pagina = CInt(IndirizzoAssolutoInizioArea - IndirizzoInizioCalibrazione)
        residuooffset_al_multiplo_pagina = PageSize - residuooffset_al_multiplo_pagina Mod PageSize
        If residuooffset_al_multiplo_pagina = PageSize Then
            residuooffset_al_multiplo_pagina = 0
        End If
        Dim CalibrationChangedData() As Byte
        ReDim CalibrationChangedData(-1)
        Do
            If Not (ProgramInterfaceCalibrationObject Is Nothing) Then
                ' Escape from the progress form stops the transfer with error 11; with no form,
                ' only verification errors can stop it.
                If ProgramInterfaceCalibrationObject.EscapeInProgressBar Then
                    errore = 11
                    Exit Do
                End If
            End If


            If residuooffset_al_multiplo_pagina > 0 Then
                misura = 1
                residuooffset_al_multiplo_pagina -= 1
            Else
                misura = PageSize
            End If

            ' Near the end of the data, a page that does not fit is replaced by 2-byte writes, or
            ' a single 1-byte write when the remaining count is odd. For example, 4 bytes left
            ' with PageSize 16 become two 2-byte writes.
            If ByteTrans + misura > Lent Then
                If ((Lent - ByteTrans) Mod 2) = 0 Then
                    misura = 2
                Else
                    misura = 1
                End If
            End If

            ' Chunks of up to 4 bytes go through a plain write, and larger chunks use the E5/E8/E0
            ' packet sequence.
            If misura <= 4 Then
                ' Resizes the send buffer only when its size changes, keeping index 0 unused so
                ' that data sits at 1..misura.
                If Buffer1_based_per_comunicazione.Length <> (misura + 1) Then ReDim Buffer1_based_per_comunicazione(0 To misura)

                For ciclo As Integer = 1 To misura
                    Buffer1_based_per_comunicazione(ciclo) = tabletosend_1_based(ByteTrans + ciclo)
                Next
                _communication.SCO_WriteCAN_ArrayBytes_Versioni(devicename, IndirizzoProgrammazione, Buffer1_based_per_comunicazione, 1, misura)
                ByteTrans += misura
            Else
                Descalo = 5
                ' The header packet carries the target address as four big-endian bytes, followed
                ' by the chunk length.
                msgESM(0) = CType(((IndirizzoProgrammazione \ &H1000000) And &HFF), Byte)
                msgESM(1) = CType(((IndirizzoProgrammazione \ &H10000) And &HFF), Byte)
                msgESM(2) = CType(((IndirizzoProgrammazione \ &H100) And &HFF), Byte)
                msgESM(3) = CType((IndirizzoProgrammazione And &HFF), Byte)
                msgESM(4) = CType(misura, Byte)
                _communication.SCO_GenericaScritturaPacchettoCan_app(devicename, &HE5, Descalo, msgESM)
                DoubleMsPause(1.0R)
                Dim Resto As Integer = misura Mod 8
                ' Sends the chunk as full 8-byte packets, then any remainder as one packet whose
                ' command is E0 combined with the remainder count. For example, misura 20 sends
                ' two E8 packets and one E4 packet.
                For j = 1 To misura - Resto Step 8
                    Descalo = 8
                    msgESM(0) = tabletosend_1_based(ByteTrans + 1)
                    msgESM(1) = tabletosend_1_based(ByteTrans + 2)
                    msgESM(2) = tabletosend_1_based(ByteTrans + 3)
                    msgESM(3) = tabletosend_1_based(ByteTrans + 4)
                    msgESM(4) = tabletosend_1_based(ByteTrans + 5)
                    msgESM(5) = tabletosend_1_based(ByteTrans + 6)
                    msgESM(6) = tabletosend_1_based(ByteTrans + 7)
                    msgESM(7) = tabletosend_1_based(ByteTrans + 8)
                    _communication.SCO_GenericaScritturaPacchettoCan_app(devicename, &HE8, Descalo, msgESM)
                    ByteTrans += 8
                Next
                If Resto > 0 Then
                    Descalo = Resto
                    For cnt As Integer = 1 To Resto
                        msgESM(cnt - 1) = tabletosend_1_based(ByteTrans + cnt)
                    Next
                    _communication.SCO_GenericaScritturaPacchettoCan_app(devicename, CByte(&HE0 Or Resto), Resto, msgESM)
                    ByteTrans += Resto
                End If
            End If
            If Pausaflag Then DoubleMsPause(PausaMilli)

            If CalibrationChangedData.Length <> (misura + 1) Then ReDim CalibrationChangedData(0 To misura)
            ' Reads the chunk back from the device. Any return other than 1 is treated as a
            ' timeout and ends the transfer immediately.
            If _communication.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(True, devicename, IndirizzoProgrammazione, misura, CalibrationChangedData) = 1 Then
                errore = Messaggio_TrasmissioneOk_Index
                OperazioneRiuscita = False
                For cntchk As Integer = 1 To misura
                    ' Compares against doneindex rather than ByteTrans, because ByteTrans has
                    ' already advanced past this chunk while doneindex has not.
                    If CalibrationChangedData(cntchk) <> tabletosend_1_based(doneindex + cntchk) Then
                        OperazioneRiuscita = True
                        errore = ERRORE_OperazioniConDeviceAusiliario
                        errcount += 1
                        ' More than 500 byte mismatches in total abort the transfer.
                        If errcount > 500 Then Exit Do
                    End If
                    ' Records the value read back for each byte in the caller's change list. The
                    ' index is the zero-based position of that byte in the transfer, plus the
                    ' caller's offset.
                    If ChangedBufferInfo IsNot Nothing AndAlso ChangedBufferInfo.Length > 0 Then ChangedBufferInfo(ChangedBufferInfoOffset + ByteTrans - misura + cntchk - 1).valueAfter = CalibrationChangedData(cntchk)
                Next
            Else
                OperazioneRiuscita = True
                errore = ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati
                Exit Do
            End If

            ' The address and the verified count advance only after a clean readback. Progress is
            ' reported only when ByteTrans reaches a multiple of ByteToSendInESM.
            If Not OperazioneRiuscita Then
                doneindex += misura
                IndirizzoProgrammazione += misura

                If ByteTrans Mod ByteToSendInESM = 0 Then
                    If Not (ProgramInterfaceCalibrationObject Is Nothing) Then
                        ProgramInterfaceCalibrationObject.SetMessage(GetMessaggio_frmStato(2, 0, Virgolette() & NomeFileCalibrazioneOriginaleSenzaPercorso & Virgolette() & vbCrLf & "P:" & Str(PausaMilli) & " Err:" & Str(errcount)) & vbCrLf &
                                                           GetMessaggio_frmStato(4, 2, ""))
                        ProgramInterfaceCalibrationObject.UpdateNumber(ByteTrans, -1)
                    End If
                End If
            Else
                ' Winds ByteTrans back so that the same chunk is resent at the same address on the
                ' next pass.
                ByteTrans -= misura
                If Not (ProgramInterfaceCalibrationObject Is Nothing) Then
                    ProgramInterfaceCalibrationObject.SetMessage(GetMessaggio_frmStato(2, 0, Virgolette() & NomeFileCalibrazioneOriginaleSenzaPercorso & Virgolette() & vbCrLf & "P:" & Str(PausaMilli) & " Err:" & Str(errcount)) & vbCrLf &
                                                       GetMessaggio_frmStato(4, 2, ""))
                    ProgramInterfaceCalibrationObject.UpdateNumber(ByteTrans, -1)
                End If
            End If
            If Not (ProgramInterfaceCalibrationObject Is Nothing) Then '6.5.0
                Call Application.DoEvents()
            End If
        Loop While ByteTrans < Lent
        ' Success requires both that every byte was sent and that errore still holds the success
        ' index set by the last readback.
        If ByteTrans >= Lent And errore = Messaggio_TrasmissioneOk_Index Then
            If Not (ProgramInterfaceCalibrationObject Is Nothing) Then
                ProgramInterfaceCalibrationObject.UpdateNumber(CInt(Lent), -1)
                Call Application.DoEvents()
            End If
            Return True
        Else
            Return False
        End If
    End Function

#End Region

#Region "Salvataggio su file"

    ''' <summary>
    ''' Loads the device database from the XML named by the target file, with any multi-device
    ''' suffix removed. If that fails it records a message and returns 10302. Otherwise it calls the
    ''' DataSet overload below, which takes silent as its last argument.
    ''' </summary>
    Public Function Gestione_frmTrasTable_SAVE_FIRMWARE_NK(owner As Form,
                                                           silent As Boolean,
                                                           SerialNumber_DaEsterno As Integer,
                                                           NomeCompletoFileDeviceTarget As String,
                                                           ByRef FwHybridData As GallaNor.HybridData,
                                                           CRP_output_is_ignored As Integer,
                                                           ByRef CptHdrOutputBuffer As Byte(),
                                                           ByRef NomeFinaleImposto As String,
                                                           ByRef Protetto As Boolean,
                                                           ByRef errorList As List(Of String)) As Integer
        Dim DatabaseDevice As New DataSet
        Dim letturaFlag1 As Boolean = False
        Dim databaseIsEncrypted As Boolean = False
        Dim letturaFlag4 As Boolean = False
        Dim tipoAlterazione As LandaVik.LorneNex.AlterDeviceEnum = LandaVik.LorneNex.AlterDeviceEnum.Standard
        Dim letturaFlag2 As Boolean = False
        Dim letturaFlag3 As Boolean = False
        Dim letturaTesto As String = ""
        If Not _devicesXml.MyRead_DEVICE_MACRO(_remoteDatabaseManager, _remoteAgent, tipoAlterazione, DatabaseDevice, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(NomeCompletoFileDeviceTarget), letturaFlag1, letturaFlag2, letturaFlag3, letturaTesto, False, databaseIsEncrypted, letturaFlag4, False, True) Then
            errorList.Add("Unable to open XML file: " & NomeCompletoFileDeviceTarget)
            Return 10302
        Else
            Return Gestione_frmTrasTable_SAVE_FIRMWARE_NK(owner, SerialNumber_DaEsterno, DatabaseDevice, databaseIsEncrypted, NomeCompletoFileDeviceTarget, FwHybridData, CRP_output_is_ignored, CptHdrOutputBuffer, NomeFinaleImposto, Protetto, errorList, silent)
        End If
    End Function

    ''' <summary>
    ''' Splits the hybrid data's file name into path, name and extension, with the extension
    ''' uppercased. It resets LastSerialNumberStart and passes everything to Salva_NK with the
    ''' firmware title key.
    ''' </summary>
    Public Function Gestione_frmTrasTable_SAVE_FIRMWARE_NK(owner As Form,
                                                           SerialNumber_DaEsterno As Integer,
                                                           Tras_database As DataSet,
                                                           databaseIsEncrypted As Boolean,
                                                           NomeCompletoFileDeviceTarget As String,
                                                           ByRef GenericHybridData As GallaNor.HybridData,
                                                           CRP_output_is_ignored As Integer,
                                                           ByRef CptHdrOutputBuffer As Byte(),
                                                           ByRef NomeFinaleImposto As String,
                                                           ByRef Protetto As Boolean,
                                                           ByRef errorList As List(Of String),
                                                           silent As Boolean) As MEMORYINTERFACEERRORS_enum
        Dim Percorso As String = ""
        Dim Estensione As String = ""
        Dim NomeFile As String = ""
        FileModule.Split_FileName_Into_Parts(GenericHybridData.Filename(False, ""), Percorso, NomeFile, Estensione)
        Estensione = UCase(Estensione)
        LastSerialNumberStart = 0
        Return Salva_NK(owner, SerialNumber_DaEsterno, Tras_database, databaseIsEncrypted, NomeCompletoFileDeviceTarget, GenericHybridData, Percorso, NomeFile, Estensione, "SAVE_FIRMWARETOFILENK_TITLE", CptHdrOutputBuffer, NomeFinaleImposto, Protetto, errorList, False, False, 0, 0, CRP_output_is_ignored, silent)
    End Function

    ''' <summary>
    ''' Calls Salva_NK with an empty path, name and extension and the map title key. It differs from
    ''' the firmware overload by passing True together with the calibration type and the absolute
    ''' 0-based calibration index. It also resets LastSerialNumberStart first.
    ''' </summary>
    Public Function Gestione_frmTrasTable_SAVE_MAP_NK(owner As Form,
                                                      SerialNumber_DaEsterno As Integer,
                                                      Local_Database As DataSet,
                                                      databaseIsEncrypted As Boolean,
                                                      NomeCompletoFileDeviceTarget As String,
                                                      ByRef CalibrationHybridData As GallaNor.HybridData,
                                                      CalibrationType As Integer,
                                                      IndiceCalibrazioneTargetAssolutoSenzaFiltratura0Based As Integer,
                                                      ByRef CptHdrOutputBuffer As Byte(),
                                                      ByRef NomeFinaleImposto As String,
                                                      ByRef Protetto As Boolean,
                                                      ByRef errorList As List(Of String),
                                                      CRP_output_is_ignored As Integer,
                                                      silent As Boolean) As MEMORYINTERFACEERRORS_enum
        Dim Percorso As String = ""
        Dim Estensione As String = ""
        Dim NomeFile As String = ""
        LastSerialNumberStart = 0
        Return Salva_NK(owner, SerialNumber_DaEsterno, Local_Database, databaseIsEncrypted, NomeCompletoFileDeviceTarget, CalibrationHybridData, Percorso, NomeFile, Estensione, "SAVE_MAPTOFILENK_TITLE", CptHdrOutputBuffer, NomeFinaleImposto, Protetto, errorList, False, True, CalibrationType, IndiceCalibrazioneTargetAssolutoSenzaFiltratura0Based, CRP_output_is_ignored, silent)
    End Function

#End Region

End Class
End Namespace
