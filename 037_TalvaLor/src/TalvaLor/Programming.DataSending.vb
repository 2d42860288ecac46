' Sends a firmware image to a target over CAN and drives the handshake around it.
' RicavaInidirizziELunghezzaDaBuffone derives the length, the load address and an optional 32-byte
' ID area from a header inside the image. MacroLoopsAuto waits for the target to switch off and on
' or resets it, sends a preamble and optionally the start address and length, then waits for the
' ACK after flash erase. SpedizioneDati stamps a dated ID record into the image, checksums it and
' streams it in blocks, updating the progress bar and status text as it goes. Errors are appended
' as code/text pairs through AssegnaErrore_Auto, and callers detect them by testing UBound. Status
' text goes through Gestione_frmStato_Programmazione, which also pumps the window message queue
' between steps.
Imports GallaNor
Imports VallaLin
Imports IxneLor
Imports DevComponents.DotNetBar
Imports System.Windows.Forms
Imports ECTDbClassLibrary
Imports LandaVik
Imports BitRateDisplay
Imports ZalreTra
Imports TorriRix

Namespace TalvaLor
Partial Public Class Programming
    Implements IDisposable

#Region "Parte Comune"

#Region "errors"

#End Region



    ''' <summary>
    ''' Writes the ID record into BuffoneBin when an ID area is given, sums the first LenBin bytes
    ''' into CheckSum, then sends the image in blocks through _communication. It returns True only
    ''' when all LenBin bytes went out. On escape or a CAN write failure it appends an error,
    ''' returns False and leaves BytesTrasmessi at the count already sent. BuffoneBin's contents are
    ''' changed in place, so the caller sees the stamped record afterwards.
    ''' </summary>
    Function SpedizioneDati(ByVal BuffoneBin() As Byte, ByVal AdrStartBin As ULong, ByVal LenBin As Integer, ByVal DeviceName As String, ByVal PacketPacketuSecInterval As Integer, ByRef BytesTrasmessi As Integer, ByRef CheckSum As Integer, ByRef StatoCorrente_Code() As Integer, ByRef StatoCorrente_Text() As String, ByVal AdrStartIDArea As ULong, AdrStopIDArea As ULong, ByVal NomeFirmware As String, ByVal Nometabella As String, ByVal CodiceInterfacciaCan As Integer, ByVal CodiceDelSofwareProgrammatore As Integer, ByVal SerialeECU As String) As Boolean

        Dim Buffone2(-1) As Byte
        Dim larghezza_trasmissione As Integer
        Dim tronca As Boolean = False
        Dim millisecondi_come_pacchetti As Integer
        Dim BloccoDati_Bytes() As Byte
        Dim aux_mess As String = ""
        Dim aux_act As String = ""
        Dim aux_pred As String = ""
        Dim aux_test As String = ""
        Dim buf_in As Integer
        Dim bytes_da_inviare As Integer
        Dim buf1_out As Integer
        Dim buf2_out As String = ""
        Dim tempo_passato_sec As Double
        Dim tempo_totale_previsto_in_sec As Double
        Dim ls2 As Double
        Dim tempo_inizio_msec As Long
        Dim tempo_i2_msec As Long
        Dim BT1 As String = ""
        Dim ritstr As String = ""
        Dim stringa As String = ""
        Dim i As Integer

        ' Progress and speed are refreshed only when BytesTrasmessi is a multiple of this width;
        ' block sizes below are multiples of 1024, so every full block triggers an update.
        larghezza_trasmissione = 1024
        ' Passes the per-packet interval to the communication layer before any block is sent.
        _communication.SCO_Tempo_Scrittura_Flash_uSec(PacketPacketuSecInterval)


        ' A nonzero ID-area start means a record is built: indices 0-4 hold the CAN interface code
        ' text, 5-8 the year, 9-11 the month text, 12-13 the day, 14-29 either two names or the
        ' serial, and 30 the programmer software code, while 31 and 32 stay zero.
        If AdrStartIDArea > 0 Then
            tronca = True
            ' Upper bound 32 gives 33 bytes, one more than the 32 that are copied into the image.
            ReDim Buffone2(32)
            ' Names are left-padded with spaces and cut to their last 8 characters, e.g. "FW12"
            ' becomes four spaces followed by FW12, so each name fills exactly 8 bytes.
            NomeFirmware = Microsoft.VisualBasic.Right(StrDup(8, " ") & NomeFirmware, 8)
            Nometabella = Microsoft.VisualBasic.Right(StrDup(8, " ") & Nometabella, 8)
            ' The date is read from Now at send time, so the stamped record differs between runs;
            ' the month text comes from MeseInglese after InizializzaMesiInglesi.
            InizializzaMesiInglesi()
            aux_mess = StriZeri(CodiceInterfacciaCan, 5)
            aux_act = Trim(Year(Now))
            aux_pred = MeseInglese(Month(Now))
            ' The day is turned into a number and formatted to two characters by StriZeri before
            ' being split into bytes.
            aux_test = StriZeri(Val(CStr(DateAndTime.Day(Now))), 2)
            buf_in = 0
            Buffone2(buf_in) = ASCASCII(Mid(aux_mess, 1, 1))
            buf_in += 1
            Buffone2(buf_in) = ASCASCII(Mid(aux_mess, 2, 1))
            buf_in += 1
            Buffone2(buf_in) = ASCASCII(Mid(aux_mess, 3, 1))
            buf_in += 1
            Buffone2(buf_in) = ASCASCII(Mid(aux_mess, 4, 1))
            buf_in += 1
            Buffone2(buf_in) = ASCASCII(Mid(aux_mess, 5, 1))
            buf_in += 1
            Buffone2(buf_in) = ASCASCII(Mid(aux_act, 1, 1))
            buf_in += 1
            Buffone2(buf_in) = ASCASCII(Mid(aux_act, 2, 1))
            buf_in += 1
            Buffone2(buf_in) = ASCASCII(Mid(aux_act, 3, 1))
            buf_in += 1
            Buffone2(buf_in) = ASCASCII(Mid(aux_act, 4, 1))
            buf_in += 1
            Buffone2(buf_in) = ASCASCII(Mid(aux_pred, 1, 1))
            buf_in += 1
            Buffone2(buf_in) = ASCASCII(Mid(aux_pred, 2, 1))
            buf_in += 1
            Buffone2(buf_in) = ASCASCII(Mid(aux_pred, 3, 1))
            buf_in += 1
            Buffone2(buf_in) = ASCASCII(Mid(aux_test, 1, 1))
            buf_in += 1
            Buffone2(buf_in) = ASCASCII(Mid(aux_test, 2, 1))
            ' Serials shorter than 13 characters after trimming fall back to the firmware and
            ' table names; otherwise the first 13 serial characters are used untrimmed, plus three
            ' zero bytes, so both branches end at index 29.
            If Len(Trim(SerialeECU)) < 13 Then
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(NomeFirmware, 1, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(NomeFirmware, 2, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(NomeFirmware, 3, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(NomeFirmware, 4, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(NomeFirmware, 5, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(NomeFirmware, 6, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(NomeFirmware, 7, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(NomeFirmware, 8, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(Nometabella, 1, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(Nometabella, 2, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(Nometabella, 3, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(Nometabella, 4, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(Nometabella, 5, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(Nometabella, 6, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(Nometabella, 7, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(Nometabella, 8, 1))
            Else
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(SerialeECU, 1, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(SerialeECU, 2, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(SerialeECU, 3, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(SerialeECU, 4, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(SerialeECU, 5, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(SerialeECU, 6, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(SerialeECU, 7, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(SerialeECU, 8, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(SerialeECU, 9, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(SerialeECU, 10, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(SerialeECU, 11, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(SerialeECU, 12, 1))
                buf_in += 1
                Buffone2(buf_in) = ASCASCII(Mid(SerialeECU, 13, 1))
                buf_in += 1
                Buffone2(buf_in) = 0
                buf_in += 1
                Buffone2(buf_in) = 0
                buf_in += 1
                Buffone2(buf_in) = 0
            End If
            buf_in += 1
            ' Index 30 in both branches.
            Buffone2(buf_in) = CodiceDelSofwareProgrammatore
        Else
            tronca = False
        End If

        ' When the bounds come from RicavaInidirizziELunghezzaDaBuffone, stop minus start is 32,
        ' so quanto is 32 and record byte 32 is never copied; dove is the area's offset inside the
        ' image, e.g. image start 10000h and ID start 10100h give 256.
        If tronca Then
            Dim quanto As Integer
            Dim dove As Integer
            quanto = AdrStopIDArea - AdrStartIDArea
            dove = AdrStartIDArea - AdrStartBin
            Array.ConstrainedCopy(Buffone2, 0, BuffoneBin, dove, quanto)
        End If

        ' CheckSum is the plain sum of the first LenBin bytes after stamping, so it includes the
        ' ID record; e.g. bytes 1, 2 and 255 give 258.
        CheckSum = 0
        For i = 0 To LenBin - 1
            CheckSum += BuffoneBin(i)
        Next

        SpedizioneDati = False
        BytesTrasmessi = 0

        ' Block size starts at 16384 and drops by 1024 while it exceeds a tenth of LenBin,
        ' stopping at 1024; e.g. LenBin 50000 gives 4096, LenBin 5000 gives 1024 and LenBin 200000
        ' keeps 16384.
        millisecondi_come_pacchetti = 1024 * 16
        Do While millisecondi_come_pacchetti > LenBin / 10
            millisecondi_come_pacchetti -= 1024
            If millisecondi_come_pacchetti = 1024 Then Exit Do
        Loop
        ' The block buffer is reused for every chunk; the last, shorter chunk overwrites only its
        ' first bytes, and bytes_da_inviare is passed alongside it to say how many count.
        ReDim BloccoDati_Bytes(millisecondi_come_pacchetti - 1)

        ' Start tick of the whole transfer, used for elapsed time and average speed.
        tempo_inizio_msec = ApplicationResources.Host.SystemServices.Clock.TickCount

        Do
            ' Per-block start tick, used for the current block speed and the remaining-time
            ' estimate.
            tempo_i2_msec = ApplicationResources.Host.SystemServices.Clock.TickCount

            ' The form's escape flag is cleared once consumed so a later send does not abort
            ' immediately; leaving through Fine keeps the result False.
            If ProgrammingForm._escapePressed Then
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Programmazione_interrotta_da_utente)
                ProgrammingForm._escapePressed = False
                GoTo Fine
            End If

            ' Each chunk is a full block or whatever remains of LenBin.
            If LenBin - BytesTrasmessi > millisecondi_come_pacchetti Then
                bytes_da_inviare = millisecondi_come_pacchetti
            Else
                bytes_da_inviare = LenBin - BytesTrasmessi
            End If

            Array.ConstrainedCopy(BuffoneBin, BytesTrasmessi, BloccoDati_Bytes, 0, bytes_da_inviare)


            ' A return of 0 from the CAN write is treated as a transmission failure.
            If _communication.SCO_GenericaScritturaPacchettiCan(DeviceName, bytes_da_inviare, BloccoDati_Bytes) = 0 Then
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Trasmissione_Interrotta_per_errore_CAN)
                GoTo Fine
            End If


            BytesTrasmessi += bytes_da_inviare

            If BytesTrasmessi Mod larghezza_trasmissione = 0 Then

                ' Percentage as a ratio, e.g. 8192 of 50000 bytes gives 16.384, stored as 16;
                ' anything above 100 is clamped.
                buf1_out = (BytesTrasmessi / LenBin) * 100

                If buf1_out > 100 Then buf1_out = 100
                ProgrammingForm.TProgressBar.Value = buf1_out

                ' Despite its name this holds the seconds elapsed since the transfer began,
                ' feeding the average speed and elapsed-time text; tempo_passato_sec covers only
                ' this block.
                tempo_totale_previsto_in_sec = (ApplicationResources.Host.SystemServices.Clock.TickCount - tempo_inizio_msec) / 1000
                tempo_passato_sec = (ApplicationResources.Host.SystemServices.Clock.TickCount - tempo_i2_msec) / 1000

                ' The average speed in KB per second is computed only once time has passed, which
                ' avoids dividing by zero; otherwise the previous text is kept.
                If tempo_totale_previsto_in_sec > 0 Then buf2_out = NUM_to_STRINGA_decimali(BytesTrasmessi / 1024 / tempo_totale_previsto_in_sec, 2) & " Kb/s"
                If tempo_passato_sec > 0 Then
                    ' Speed of the block just sent; a block measured at zero time shows a dash
                    ' instead.
                    ritstr = NUM_to_STRINGA_decimali(bytes_da_inviare / 1024 / tempo_passato_sec, 2) & " Kb/s"
                Else
                    ritstr = "- Kb/s"
                End If
                BT1 = tempo_totale_previsto_in_sec.ToString("#0.0") & " s"

                ' Remaining time extrapolates this block's rate over the bytes left, e.g. a
                ' 4096-byte block taking 0.5 s with 20480 bytes left gives 2.5 s.
                If BytesTrasmessi > 0 Then
                    If LenBin <= BytesTrasmessi Then
                        ls2 = 0
                    Else
                        If bytes_da_inviare > 0 Then
                            ls2 = tempo_passato_sec / bytes_da_inviare * (LenBin - BytesTrasmessi)
                        Else
                            ls2 = 0
                        End If
                    End If
                    stringa = ls2.ToString("#0.0") & " s"
                Else
                    stringa = "- s"
                End If

                ' Replaces the status text with sent and total bytes, block speed, elapsed seconds
                ' and remaining seconds.
                Gestione_frmStato_Programmazione("SINGLE", String.Format("{0:#0} / {1:#0} bytes   {2}   {3}  {4}", BytesTrasmessi, LenBin, ritstr, BT1, stringa))
            End If
        Loop Until BytesTrasmessi >= LenBin

        ' After the last chunk the bar is forced full and the remaining time shown as 0, because
        ' the final partial chunk may not land on a 1024 boundary.
        ProgrammingForm.TProgressBar.Value = ProgrammingForm.TProgressBar.Maximum
        Gestione_frmStato_Programmazione("SINGLE", String.Format("{0:#0} / {1:#0} bytes   {2}   {3}  0", BytesTrasmessi, LenBin, ritstr, BT1))
        SpedizioneDati = True
' Reached on success and on the escape and CAN failure paths, so sent and expected byte counts are
' logged in each case.
Fine:
        Logga("Trasmessi:" & Str(BytesTrasmessi) & "  Lunghezza:" & Str(LenBin), True)
        Exit Function
    End Function

    ''' <summary>
    ''' Determines LenBin and AdrStartBin and, when a header is read, AdrStopBin and the ID-area
    ''' bounds; returns True when done and False if any step raises an error. Outputs not assigned
    ''' on a path, such as the stop and ID bounds when Invia_inizio_e_lunghezza is 0, keep what the
    ''' caller passed in.
    ''' </summary>
    Function RicavaInidirizziELunghezzaDaBuffone(ByVal Buffone() As Byte, _
                                                 ByVal Invia_inizio_e_lunghezza As Integer, _
                                                 ByVal Indirizzo_assoluto As ULong, _
                                                 ByVal Indirizzo_interno_a_file As Long, _
                                                 ByRef LenBin As Integer, _
                                                 ByVal Lunghezza_massima_bin As Integer, _
                                                 ByRef AdrStartBin As ULong, _
                                                 ByRef AdrStopBin As ULong, _
                                                 ByRef AdrStartIDArea As ULong, _
                                                 ByRef AdrStopIDArea As ULong) As Boolean

        Dim indice As Integer

        RicavaInidirizziELunghezzaDaBuffone = False
        On Error GoTo Errore
        ' LenBin is the whole buffer length, capped by Lunghezza_massima_bin only when that limit
        ' is positive; e.g. a 70000-byte buffer with a 65536 limit gives 65536.
        LenBin = UBound(Buffone) + 1
        If Lunghezza_massima_bin > 0 And LenBin > Lunghezza_massima_bin Then LenBin = Lunghezza_massima_bin
        ' 0 means the fixed absolute address is used and no header is read.
        If Invia_inizio_e_lunghezza = 0 Then
            AdrStartBin = Indirizzo_assoluto
        Else
            ' Indirizzo_interno_a_file is a 1-based offset to a header of big-endian 4-byte
            ' fields: start, stop, two reserved words, a marker, then ID start and ID stop at
            ' header offsets 20 and 24.
            If Indirizzo_interno_a_file > 0 Then
                indice = Indirizzo_interno_a_file - 1
                AdrStartBin = NumeroEsaInBuffer(indice, Buffone, 4)
                indice += 4
                AdrStopBin = NumeroEsaInBuffer(indice, Buffone, 4)
                indice += 4

                indice += 4 '4 bytes reserved

                indice += 4 'kernel revision short12 byte reserved

                ' The ID bounds are read only when the marker word matches this fixed value;
                ' otherwise both are zeroed, which makes SpedizioneDati skip stamping.
                If NumeroEsaInBuffer(indice, Buffone, 4) = 4056599281.0R Then 'Questa è la 1a area ID settata dal programmazione e corrispondente agli ID 0 , aree modificabili e NON modificabili
                    indice += 4
                    AdrStartIDArea = NumeroEsaInBuffer(indice, Buffone, 4)
                    indice += 4
                    AdrStopIDArea = NumeroEsaInBuffer(indice, Buffone, 4)
                    ' Only a span of exactly 32 is kept, matching the 32 bytes SpedizioneDati
                    ' copies; any other span disables the ID area.
                    If AdrStopIDArea - AdrStartIDArea <> 32 Then AdrStartIDArea = 0 : AdrStopIDArea = 0
                Else
                    AdrStartIDArea = 0
                    AdrStopIDArea = 0
                End If
            Else
                ' A header offset of 0 or less falls back to the absolute address and clears the
                ' stop address; the ID bounds are left as passed.
                AdrStartBin = Indirizzo_assoluto
                AdrStopBin = 0
            End If
        End If
        RicavaInidirizziELunghezzaDaBuffone = True
        Exit Function
Fine:
        Exit Function
' Any runtime error, such as an index past the end of Buffone while reading the header, lands here
' and the function returns False; outputs assigned before the error keep their values.
Errore:
        Resume Fine
    End Function

    ''' <summary>
    ''' Appends one code and its text to the parallel state arrays, growing each by one, and the
    ''' caller's arrays are replaced by the grown copies. Callers in this file test
    ''' UBound(StatoCorrente_Code) &gt; 0 for an error, so the arrays are expected to arrive holding
    ''' a single entry at index 0.
    ''' </summary>
    Sub AssegnaErrore_Auto(ByRef StatoCorrente_Code() As Integer, ByRef StatoCorrente_Text() As String, ByRef CodiceErrore As Integer, Optional ByRef stringa As String = "")
        ReDim Preserve StatoCorrente_Code(UBound(StatoCorrente_Code) + 1)
        ReDim Preserve StatoCorrente_Text(UBound(StatoCorrente_Text) + 1)
        StatoCorrente_Code(UBound(StatoCorrente_Code)) = CodiceErrore
        StatoCorrente_Text(UBound(StatoCorrente_Text)) = stringa
    End Sub

    ''' <summary>
    ''' Reads numero_bytes bytes one at a time from an open file at its current position into
    ''' Buffer(1..n), leaving index 0 unused. Flag 0 treats the first byte as most significant and
    ''' any other value the last; e.g. bytes 12h 34h give 1234h or 3412h.
    ''' </summary>
    Function NumeroEsaInFile(ByVal numero_file As Short, ByVal numero_bytes As Short, ByVal Indirizzo_interno_a_file_MSBLSB_LSBMSB As Short) As Long
        Dim i As Short
        Dim Buffer(numero_bytes) As Byte
        For i = 1 To numero_bytes
            FileGet(numero_file, Buffer(i))
        Next
        NumeroEsaInFile = 0
        If Indirizzo_interno_a_file_MSBLSB_LSBMSB = 0 Then
            For i = 1 To numero_bytes - 1
                NumeroEsaInFile = NumeroEsaInFile + Buffer(i)
                NumeroEsaInFile = NumeroEsaInFile * 256
            Next i
            NumeroEsaInFile = NumeroEsaInFile + Buffer(numero_bytes)
        Else
            For i = numero_bytes To 2 Step -1
                NumeroEsaInFile = NumeroEsaInFile + Buffer(i)
                NumeroEsaInFile = NumeroEsaInFile * 256
            Next i
            NumeroEsaInFile = NumeroEsaInFile + Buffer(1)
        End If
    End Function

    ''' <summary>
    ''' Combines numero_bytes bytes starting at Indice as a big-endian number, e.g. 01 02 03 04
    ''' gives 01020304h. The loop shifts in all but the last byte, and when it ends i equals Indice
    ''' + numero_bytes - 1, which is how the final byte is added; with numero_bytes 1 the body is
    ''' skipped and Buffone(Indice) alone is returned.
    ''' </summary>
    Function NumeroEsaInBuffer(ByVal Indice As Integer, ByVal Buffone() As Byte, ByVal numero_bytes As Short) As Long
        Dim i As Integer
        NumeroEsaInBuffer = 0
        For i = Indice To Indice + numero_bytes - 2
            NumeroEsaInBuffer = NumeroEsaInBuffer + Buffone(i)
            NumeroEsaInBuffer = NumeroEsaInBuffer * 256
        Next i
        NumeroEsaInBuffer = NumeroEsaInBuffer + Buffone(i)
    End Function
#End Region


#Region "Tutorial"

    ''' <summary>
    ''' Shows the application bit rate for ApplicationIndex and the kernel bit rate for
    ''' ActiveBitRate, in black when the matching state flag is set and red otherwise; any other
    ''' index leaves the label unchanged. Str puts a leading space before positive numbers.
    ''' </summary>
    Public Sub PrintBitRateLabel(devicename As String, appkerindex As Byte)
        Select Case appkerindex
            Case ApplicationIndex
                ProgrammingForm.BitRateLabel.Text = Str(_communication.DevIDVAR(devicename).BitRate_Application) & " Kb/s"
                If _communication.DevIDVAR(devicename).BitRateState_Application Then
                    ProgrammingForm.BitRateLabel.ForeColor = Drawing.Color.Black
                Else
                    ProgrammingForm.BitRateLabel.ForeColor = Drawing.Color.Red
                End If
            Case ActiveBitRate
                ProgrammingForm.BitRateLabel.Text = Str(_communication.DevIDVAR(devicename).BitRate_Kernel) & " Kb/s"
                If _communication.DevIDVAR(devicename).BitRateState_Kernel Then
                    ProgrammingForm.BitRateLabel.ForeColor = Drawing.Color.Black
                Else
                    ProgrammingForm.BitRateLabel.ForeColor = Drawing.Color.Red
                End If
        End Select

    End Sub

    ''' <summary>
    ''' "APPEND" adds the text on a new CR-LF line after the current status; any other mode, such as
    ''' "SINGLE", replaces it.
    ''' </summary>
    Sub Gestione_frmStato_Programmazione(ByVal Modo As String, ByVal Testoin As String)
        Dim s1 As String

        s1 = Testoin


        If Modo = "APPEND" Then
            s1 = ProgrammingForm.TestoStato.Text & Chr(13) & Chr(10) & s1
        End If
        ProgrammingForm.TestoStato.Text = s1
        ' Processes pending window messages so the form repaints and handles input while the long
        ' send and wait loops run.
        Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Starts logging, shows the programming form and then applies its texts for LanguageCode.
    ''' </summary>
    Public Sub InizializzaProgrammazione()
        InizializzaLog()
        Call ProgrammingForm.Show()
        IxneLor.Carico_lingua_form(_applicationMenu, LanguageCode, ProgrammingForm, ProgrammingForm.Name, True)
    End Sub

#End Region

    '******** FUNZIONI E PROCEDURE COMUNI  ALLA PROGRAMMAZIONE su TP000 e SU ECU ********
#Region "FUNZIONI PER IL FLUSSO DI TRASMISSIONE (AUTO)"
    ''' <summary>
    ''' Drives the target through switch-off and switch-on waits or an explicit reset, sends a
    ''' preamble and optionally the start address and length, then waits for the ACK after flash
    ''' erase. It returns 1 on success and 0 with an error appended otherwise. DurataLoopAckInmSec
    ''' stays -1 unless the ACK wait fails, in which case it holds that wait's duration in
    ''' milliseconds. The whole sequence repeats while the ACK wait sets ResettatoForzatamente.
    ''' </summary>
    Function MacroLoopsAuto(ByVal owner As Form, _
                            ByVal Programmer_id As Integer, _
                            ByVal devicename As String, _
                            ByRef TestIdDevice As Boolean, _
                            ByRef StatoCorrente_Code() As Integer, _
                            ByRef StatoCorrente_Text() As String, _
                            ByVal CarattereFirmware As String, _
                            ByVal Invia_inizio_e_lunghezza As Integer, _
                            ByVal AdrStartBin As ULong, _
                            ByVal LenBin As Integer, _
                            ByVal GeneralCpVersion As Integer, _
                            ByVal CpVersion As Integer, _
                            ByVal ResetEsplicito As Boolean, _
                            ByVal ResetVar As SyneBex.ResetType, _
                            ByVal TimeLeft As SyneBex.TimeLeftType, _
                            ByVal NomeOggettoLocale As String, _
                            ByVal TempodiSpegnimentoIpotizzatoInSec As Double, _
                            ByVal MSG_Array() As String, _
                            ByVal LetturaInizioTSProibita As Boolean, _
                            ByRef DurataLoopAckInmSec As Double, _
                            ByVal Istruzioni() As Instruction, _
                            ByVal DeviceNameAux As String _
                            ) As Integer

        Dim RX_Compliant As Boolean
        Dim handler As Integer
        Dim buf5() As Byte = New Byte(7) {}
        Dim ResettatoForzatamente As Boolean = False
        Dim IDArea_InizioArea As Integer
        Dim ITime1 As Long
        Dim ITime2 As Long
        Dim res As GallaNor.AddressS

        DurataLoopAckInmSec = -1
        MacroLoopsAuto = 0

        Do
            'ACCENSIONE TARGET********************************************************

            If ResetEsplicito Then
                res = New GallaNor.AddressS
                ' If the static-table start address cannot be read, explicit reset is dropped for
                ' the rest of this call, later passes included, and the switch-off/on path is
                ' used.
                If _communication.SCO_get_indirizzo_inizio_tab_statica(UseExtendedAddressing, devicename, True, True).IsOK = False Then
                    ResetEsplicito = False
                End If
            End If
            ' The forced reset happens only on a pass before the ACK wait reports a forced reset;
            ' later passes take the wait path instead.
            If ResetEsplicito And Not ResettatoForzatamente Then
                Logga("Auto", True)
                Gestione_frmStato_Programmazione("APPEND", MSG_Array(8))  'Inizializzazione in ricezione automatica...
                Logga("Wren", True)
                _communication.SCO_EnWren()
                Gestione_frmStato_Programmazione("APPEND", MSG_Array(9)) 'Invio comando di EnWren...
                Gestione_frmStato_Programmazione("APPEND", MSG_Array(Messaggio_AttesaAccensione_Index)) 'Attesa spegnimento del target...
                Logga("Reset centralina forzato", True)
                Resetta(devicename, ResetVar)
            Else

                ' When LetturaInizioTSProibita is set, the switch-off wait is skipped.
                If Not LetturaInizioTSProibita Then
                    RX_Compliant = False

                    Logga("Loop->Off", True)
                    LoopDiAttesaCommutazioneSuOff_Auto(owner, handler, devicename, GeneralCpVersion, TimeLeft, RX_Compliant, StatoCorrente_Code, StatoCorrente_Text, NomeOggettoLocale, ResetEsplicito, TempodiSpegnimentoIpotizzatoInSec, MSG_Array)

                    ' An error appended by the wait makes UBound positive and the function stops
                    ' with result 0; a handler other than 1 without an appended error is reported
                    ' as an ENQ reception error.
                    If UBound(StatoCorrente_Code) > 0 Then
                        Exit Function
                    End If
                    If handler <> 1 Then
                        AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_in_ricezione_ENQ)
                        Exit Function
                    End If
                End If

                Gestione_frmStato_Programmazione("APPEND", MSG_Array(8))  'Inizializzazione in ricezione automatica...
                Logga("Wren", True)
                _communication.SCO_EnWren()
            End If

            ' Only the non-explicit path clears the interface buffer and chooses its status
            ' message by LetturaInizioTSProibita.
            If Not ResetEsplicito Then
                _communication.SCO_ResetBufferInterface()

                If LetturaInizioTSProibita Then
                    Gestione_frmStato_Programmazione("APPEND", MSG_Array(7)) 'Verifica Apparizione REBOOTING...
                Else
                    Gestione_frmStato_Programmazione("APPEND", MSG_Array(2)) 'Verifica Apparizione REBOOTING...
                End If
            End If

            RX_Compliant = False

            Logga("Loop->On", True)
            ' The switch-on wait runs on every path, and its errors are handled as for the
            ' switch-off wait.
            LoopDiAttesaCommutazioneSuOn_Auto(owner, handler, devicename, RX_Compliant, TestIdDevice, StatoCorrente_Code, StatoCorrente_Text, Istruzioni, devicename)

            If UBound(StatoCorrente_Code) > 0 Then
                Exit Function
            End If
            If handler <> 1 Then
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_in_ricezione_ENQ)
                Exit Function
            End If

            Gestione_frmStato_Programmazione("APPEND", MSG_Array(3))  'Invio comando di EnWren...

            ' The preamble is the same six fixed bytes, with the firmware character added as a
            ' seventh when one is given; the length and IDArea_InizioArea are both 6 or both 7 to
            ' match.
            If Not CarattereFirmware = "" Then
                Logga("Sending pre7", True)
                IDArea_InizioArea = 7
                buf5(0) = &HFF
                buf5(1) = &HAA
                buf5(2) = &H2A
                buf5(3) = &H55
                buf5(4) = &HAA
                buf5(5) = &H5A
                buf5(6) = ASCASCII(CarattereFirmware)
                _communication.SCO_GenericaScritturaPacchettoCan_ker(devicename, 7, IDArea_InizioArea, buf5)

            Else
                Logga("Sending pre6", True)
                IDArea_InizioArea = 6
                buf5(0) = &HFF
                buf5(1) = &HAA
                buf5(2) = &H2A
                buf5(3) = &H55
                buf5(4) = &HAA
                buf5(5) = &H5A
                _communication.SCO_GenericaScritturaPacchettoCan_ker(devicename, 6, IDArea_InizioArea, buf5)
            End If

            'INVIO INIZIO E LUNGHEZZA********************************************************
            If Invia_inizio_e_lunghezza Then
                ' Any nonzero Invia_inizio_e_lunghezza sends an 8-byte packet: address bytes 0-3
                ' most significant first, byte 4 zero, and the low 24 bits of LenBin in bytes 5-7;
                ' e.g. address 12000h and length 1A2B3h give 00 01 20 00 00 01 A2 B3.
                IDArea_InizioArea = 8
                buf5(0) = AdrStartBin \ &H1000000 And &HFF
                buf5(1) = AdrStartBin \ &H10000 And &HFF
                buf5(2) = AdrStartBin \ &H100 And &HFF
                buf5(3) = AdrStartBin And &HFF

                buf5(4) = 0

                buf5(5) = LenBin \ &H10000 And &HFF
                buf5(6) = LenBin \ &H100 And &HFF
                buf5(7) = LenBin And &HFF

                _communication.SCO_GenericaScritturaPacchettoCan_ker(devicename, 8, IDArea_InizioArea, buf5)

                Logga("Sending Beg." & Str(AdrStartBin) & " Size" & Str(LenBin), True)
            End If

            handler = 0
            RX_Compliant = False
            ' The ACK wait is timed so its duration can be reported when it fails.
            ITime1 = ApplicationResources.Host.SystemServices.Clock.TickCount
            Logga("Loop->ACK", True)
            LoopDiAttesaACKDopoCancellazioneFlash_Auto(handler, devicename, RX_Compliant, TestIdDevice, StatoCorrente_Code, StatoCorrente_Text, ResettatoForzatamente)
            ITime2 = ApplicationResources.Host.SystemServices.Clock.TickCount

            If handler <> 1 Then
                Logga("Loop->ACK: No", True)
                AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_in_ricezione_ACK)
                DurataLoopAckInmSec = ITime2 - ITime1
                Exit Function
            Else
                Logga("Loop->ACK: Ok", True)
            End If
        Loop While ResettatoForzatamente
        ' Reached only after an ACK on a pass where no forced reset was reported.
        MacroLoopsAuto = 1

    End Function
#End Region

End Class
End Namespace
