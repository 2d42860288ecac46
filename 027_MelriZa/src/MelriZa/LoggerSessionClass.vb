' Holds one logging session split into parts, each a LoggerPartClass with a time stream and one
' stream per logged channel, and records session and part start and end dates plus per-part
' minimum and maximum sampling rates as acquisitions arrive. AddPart appends a part and makes it
' current, and SettaDateSessioneEparte then updates whichever part is current. The session can be
' exported three ways: a single binary file with header value 4 built by SavingInBinaryWriter and
' closed by a background worker, a single binary file with header value 3 written by
' ScriviFileBinarioComplessivo, or one MDF file per part. DimensioneFileBinarioComplessivo adds up
' the byte size of the binary layout without writing anything. Each export walks parts 0 through
' Sessione_ParteCorrente and leaves every part stream positioned at its end so logging can keep
' appending.
Imports System.IO
Imports GallaNor
Imports System.ComponentModel
Imports StreamCopy
Imports DisplayLogging

Namespace MelriZa
Public Class LoggerSessionClass
    Implements IDisposable

    ''' <summary>
    ''' Set by Dispose(Boolean) whether or not disposing is True, so a second Dispose call releases
    ''' nothing again.
    ''' </summary>
    Protected disposed As Boolean = False

    ''' <summary>
    ''' Declared WithEvents so the DoWork and RunWorkerCompleted handlers below attach through their
    ''' Handles clauses.
    ''' </summary>
    Private WithEvents SavingWorker As New System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' Shared by SavingInBinaryWriter, which fills it, the worker's DoWork, which closes it, and
    ''' Dispose; a new save disposes the previous writer first.
    ''' </summary>
    Private SavingBinaryWriter As BinaryWriter

    Public MYLOGMODE As Integer

    Public EBL_Output_Flag As Boolean
    Public ETL_Output_Flag As Boolean
    Public MDF_Output_Flag As Boolean

    ''' <summary>
    ''' Reference time for trigger offsets: each trigger is stored as its distance from InizioLog
    ''' divided by 1000.
    ''' </summary>
    Private InizioLog As DateTime

    ''' <summary>
    ''' Index of the newest part; AddPart keeps it equal to Partcount - 1, and every export loop
    ''' uses it as its upper bound.
    ''' </summary>
    Public Sessione_ParteCorrente As Integer
    Public Partcount As Integer
    Public SessionParts() As LoggerPartClass

    Public Sessione_Intestazione As String
    Public Sessione_Descrizione As String
    Public Sessione_DataInizioSessione_Flag As Boolean
    Public Sessione_DataInizioSessione As Date
    Public Sessione_DataFineSessione As Date


    Public Sub New(LOGMODE_in As Integer, EBL_Output_Flag_in As Boolean, ETL_Output_Flag_in As Boolean, MDF_Output_Flag_in As Boolean, InizioLog_in As Date)
        MYLOGMODE = LOGMODE_in
        EBL_Output_Flag = EBL_Output_Flag_in
        ETL_Output_Flag = ETL_Output_Flag_in
        MDF_Output_Flag = MDF_Output_Flag_in
        InizioLog = InizioLog_in
        Partcount = 0
    End Sub

    ''' <summary>
    ''' Waits for a running save before releasing the worker, the save writer and every part, so the
    ''' writer is not disposed while the worker is still closing it.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                ' Polls in 1 ms steps until the background close has finished.
                Do Until SavingWorker.IsBusy = False
                    msPause(1)
                Loop
                SavingWorker?.Dispose()
                SavingBinaryWriter?.Dispose()
                ' Dispose of managed resources
                For Each part As LoggerPartClass In If(SessionParts, New LoggerPartClass() {})
                    part?.Dispose()
                Next
            End If
        End If
        Me.disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Grows SessionParts by one slot with ReDim Preserve, keeping existing parts; after the first
    ''' call Partcount = 1 and Sessione_ParteCorrente = 0.
    ''' </summary>
    Public Sub AddPart(primafinestra As Integer, ultimafinestra As Integer, ByRef index_table_log(,) As Integer)
        ReDim Preserve SessionParts(Partcount)
        SessionParts(Partcount) = New LoggerPartClass(MYLOGMODE, primafinestra, ultimafinestra, EBL_Output_Flag, ETL_Output_Flag, MDF_Output_Flag, InizioLog, index_table_log)
        Sessione_ParteCorrente = Partcount
        Partcount += 1
    End Sub


    ''' <summary>
    ''' Needs at least one AddPart call first, because it indexes
    ''' SessionParts(Sessione_ParteCorrente); with no parts that access raises a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub SettaDateSessioneEparte(acq As Acquisizione)
        If Sessione_DataInizioSessione_Flag = False Then
            Sessione_DataInizioSessione = acq.Tempo_Date
            Sessione_DataInizioSessione_Flag = True
        End If
        ' The session end always moves to the latest acquisition, while the start is fixed only
        ' once through the flag.
        Sessione_DataFineSessione = acq.Tempo_Date
        ' The first sample of a part only sets its start date; rates need two samples, so they are
        ' computed from the second sample on.
        If SessionParts(Sessione_ParteCorrente).Parte_DataInizio_Flag = False Then
            SessionParts(Sessione_ParteCorrente).Parte_DataInizio = acq.Tempo_Date
            SessionParts(Sessione_ParteCorrente).Parte_DataInizio_Flag = True
        Else
            ' Equal millisecond values would make the interval zero and the rate infinite, so
            ' those samples are skipped.
            If LogManager.TicksToMilliseconds(acq.Tempo_Date.Ticks) <> LogManager.TicksToMilliseconds(SessionParts(Sessione_ParteCorrente).Parte_DataFine.Ticks) Then
                ' Rate is the reciprocal of the interval in seconds; TicksToMilliseconds values
                ' 1000 and 1020 give 1 / (20 / 1000) = 50.
                Dim A As Double = 1 / ((LogManager.TicksToMilliseconds(acq.Tempo_Date.Ticks) - LogManager.TicksToMilliseconds(SessionParts(Sessione_ParteCorrente).Parte_DataFine.Ticks)) / 1000)
                If SessionParts(Sessione_ParteCorrente).MinimumSamplingRate > A Then
                    SessionParts(Sessione_ParteCorrente).MinimumSamplingRate = A
                End If
                If SessionParts(Sessione_ParteCorrente).MaximumSamplingRate < A Then
                    SessionParts(Sessione_ParteCorrente).MaximumSamplingRate = A
                End If

            End If
        End If
        ' Becomes the previous timestamp for the next call's interval and is the part end date
        ' that exports write.
        SessionParts(Sessione_ParteCorrente).Parte_DataFine = acq.Tempo_Date
    End Sub

    ''' <summary>
    ''' The whole file is written on the calling thread by SavingInBinaryWriter; only the final
    ''' Close runs on the worker. The wait first stops RunWorkerAsync from being called while the
    ''' worker is busy.
    ''' </summary>
    Public Sub PrepareSavingWorker(nomefile As String)
        Do Until SavingWorker.IsBusy = False
            msPause(1)
        Loop
        If SavingInBinaryWriter(nomefile) Then
            SuperDebugPrint("Run asynchronous save")
            SavingWorker.RunWorkerAsync(nomefile)
        Else
            SuperDebugPrint("Can't write mid file")
        End If
    End Sub

    ''' <summary>
    ''' Lets callers poll whether the background close of the last save is still running.
    ''' </summary>
    Public Function SavingWorkerISBusy() As Boolean
        Return SavingWorker.IsBusy
    End Function

    ''' <summary>
    ''' Writes the header-4 layout: header, UTF-8 title, session dates and part count, then for each
    ''' part its channel table, channel count, per-channel sample blocks, dates, duration and
    ''' triggers. Returns False on any exception, including an overflow when a stream length does
    ''' not fit in Int32. The writer stays open for the worker to close.
    ''' </summary>
    Public Function SavingInBinaryWriter(nomefile As String) As Boolean
        Try
            If SavingBinaryWriter IsNot Nothing Then
                SavingBinaryWriter.Dispose()
            End If

            SavingBinaryWriter = New BinaryWriter(New FileStream(nomefile, FileMode.Create, FileAccess.ReadWrite))

            Dim version As Int32 = 4
            SavingBinaryWriter.Write(BitConverter.GetBytes(version), 0, BitConverter.GetBytes(version).Length)

            Dim versionetipofile As Int32 = 1
            SavingBinaryWriter.Write(BitConverter.GetBytes(versionetipofile), 0, BitConverter.GetBytes(versionetipofile).Length)

            Dim nomeintestazionebinary() As Byte = System.Text.Encoding.GetEncoding(65001).GetBytes(Sessione_Intestazione)
            SavingBinaryWriter.Write(BitConverter.GetBytes(nomeintestazionebinary.Length), 0, BitConverter.GetBytes(nomeintestazionebinary.Length).Length)
            SavingBinaryWriter.Write(nomeintestazionebinary, 0, nomeintestazionebinary.Length)

            SavingBinaryWriter.Write(BitConverter.GetBytes(Sessione_DataInizioSessione.ToBinary), 0, BitConverter.GetBytes(Sessione_DataInizioSessione.ToBinary).Length)
            SavingBinaryWriter.Write(BitConverter.GetBytes(Sessione_DataFineSessione.ToBinary), 0, BitConverter.GetBytes(Sessione_DataFineSessione.ToBinary).Length)

            ' Count comes from the current part index, so a session with parts 0..2 writes 3.
            Dim numeroParti As Int32 = Sessione_ParteCorrente + 1


            SavingBinaryWriter.Write(BitConverter.GetBytes(numeroParti), 0, BitConverter.GetBytes(numeroParti).Length)
            For partindex As Integer = 0 To Sessione_ParteCorrente
                Dim channelstructure() As Byte = {}
                SessionParts(partindex).CreateBinarySerializationOfChannelTable(channelstructure)
                SavingBinaryWriter.Write(BitConverter.GetBytes(channelstructure.Length), 0, BitConverter.GetBytes(channelstructure.Length).Length)
                SavingBinaryWriter.Write(channelstructure, 0, channelstructure.Length)
                ' The per-channel loop below depends on this count, and a reader needs it to know
                ' how many channel blocks follow.
                SavingBinaryWriter.Write(BitConverter.GetBytes(SessionParts(partindex).conteggioCanaliLoggati), 0, BitConverter.GetBytes(SessionParts(partindex).conteggioCanaliLoggati).Length)
                With SessionParts(partindex)
                    For i As Integer = 0 To .conteggioCanaliLoggati - 1
                        Dim FlagcampioniLoggati As Boolean = True
                        SavingBinaryWriter.Write(BitConverter.GetBytes(FlagcampioniLoggati), 0, BitConverter.GetBytes(FlagcampioniLoggati).Length)

                        Dim quantesamples As Int32 = SessionParts(partindex).Parte_Records
                        SavingBinaryWriter.Write(BitConverter.GetBytes(quantesamples), 0, BitConverter.GetBytes(quantesamples).Length)

                        ' The time stream is stored once per part, inside the first channel's
                        ' block; the other channels write a False flag and zero size in its place.
                        If i = 0 Then
                            Dim flagtimestamp As Boolean = True
                            SavingBinaryWriter.Write(BitConverter.GetBytes(flagtimestamp), 0, BitConverter.GetBytes(flagtimestamp).Length)
                            ' The length is taken before copying, so the stored size matches the
                            ' bytes that CopyStreamToWriter appends right after it.
                            Dim dimensione As Int32 = CType(SessionParts(partindex).TimeBinaryWriter.BaseStream.Length, Int32)
                            SavingBinaryWriter.Write(BitConverter.GetBytes(dimensione), 0, BitConverter.GetBytes(dimensione).Length)
                            AppUtilities.CopyStreamToWriter(SessionParts(partindex).TimeBinaryWriter, SavingBinaryWriter)
                        Else
                            Dim flagtimestamp As Boolean = False
                            SavingBinaryWriter.Write(BitConverter.GetBytes(flagtimestamp), 0, BitConverter.GetBytes(flagtimestamp).Length)
                            Dim dimensione As Int32 = 0
                            SavingBinaryWriter.Write(BitConverter.GetBytes(dimensione), 0, BitConverter.GetBytes(dimensione).Length)
                        End If

                        Dim dimensione1 As Int32 = CType(SessionParts(partindex).ChannelsBinaryWriter(i).BaseStream.Length, Int32)
                        SavingBinaryWriter.Write(BitConverter.GetBytes(dimensione1), 0, BitConverter.GetBytes(dimensione1).Length)
                        AppUtilities.CopyStreamToWriter(SessionParts(partindex).ChannelsBinaryWriter(i), SavingBinaryWriter)
                    Next
                End With
                SavingBinaryWriter.Write(BitConverter.GetBytes(SessionParts(partindex).Parte_DataInizio.ToBinary), 0, BitConverter.GetBytes(SessionParts(partindex).Parte_DataInizio.ToBinary).Length)
                SavingBinaryWriter.Write(BitConverter.GetBytes(SessionParts(partindex).Parte_DataFine.ToBinary), 0, BitConverter.GetBytes(SessionParts(partindex).Parte_DataFine.ToBinary).Length)
                ' Part duration in seconds from the TicksToMilliseconds values of its end and
                ' start dates; 5000 and 65000 give 60.
                Dim totalseconds As Double = (LogManager.TicksToMilliseconds(SessionParts(partindex).Parte_DataFine.Ticks) - LogManager.TicksToMilliseconds(SessionParts(partindex).Parte_DataInizio.Ticks)) / 1000
                SavingBinaryWriter.Write(BitConverter.GetBytes(totalseconds), 0, BitConverter.GetBytes(totalseconds).Length)
                ' The trigger count is written even when it is zero, so a reader always finds it
                ' before the offsets.
                SavingBinaryWriter.Write(SessionParts(partindex).LogTriggerTimeTicks.Length)
                If SessionParts(partindex).LogTriggerTimeTicks.Length > 0 Then
                    For a As Integer = 0 To SessionParts(partindex).LogTriggerTimeTicks.Length - 1
                        ' Each trigger is stored as seconds from InizioLog, converting InizioLog
                        ' through TicksToMilliseconds before subtracting.
                        SavingBinaryWriter.Write((SessionParts(partindex).LogTriggerTimeTicks(a) - LogManager.TicksToMilliseconds(InizioLog.Ticks)) / 1000)
                    Next
                End If


                ' Puts each part stream back at its end so later samples are appended after the
                ' data just copied.
                SessionParts(partindex).TimeBinaryWriter.Seek(0, SeekOrigin.End)
                For i As Integer = 0 To SessionParts(partindex).conteggioCanaliLoggati - 1
                    SessionParts(partindex).ChannelsBinaryWriter(i).Seek(0, SeekOrigin.End)
                Next

            Next

            Return True

        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on the worker thread and only closes the writer that SavingInBinaryWriter has already
    ''' filled.
    ''' </summary>
    Private Sub SavingBW_DoWork(b As Object, e As System.ComponentModel.DoWorkEventArgs) _
        Handles SavingWorker.DoWork
        SavingBinaryWriter.Close()
    End Sub

    Private Sub SavingBW_RunWorkerCompleted(b As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) _
        Handles SavingWorker.RunWorkerCompleted
        SuperDebugPrint("salvataggio completato")

    End Sub

    ''' <summary>
    ''' Writes one MDF file per part and stops at the first failure, so earlier files stay on disk
    ''' while False is returned.
    ''' </summary>
    Public Function ScriviFileMDFComplessivo(nomefile As String) As Boolean
        Dim myAnswer As Boolean = True
        For partNumber As Integer = 0 To Sessione_ParteCorrente
            Dim parte As String = ""
            If Sessione_ParteCorrente > 0 Then
                ' A suffix is added only when there are several parts: with parts 0..2, "log.mdf"
                ' becomes "log_0000.mdf", "log_0001.mdf" and "log_0002.mdf"; a single part keeps
                ' the original name.
                parte = "_" & CType(partNumber, String).Trim().PadLeft(4, "0"c)
            End If
            Dim tempfile As String = Path.GetDirectoryName(nomefile) & "\" & Path.GetFileNameWithoutExtension(nomefile) & parte & Path.GetExtension(nomefile)
            myAnswer = GeneraMDF2(tempfile, Me, SessionParts(partNumber))
            If myAnswer = False Then
                Exit For
            End If
        Next
        Return myAnswer
    End Function


    ''' <summary>
    ''' Works out the part's duration in seconds the same way as the binary exports, passes it with
    ''' the session title to MDFWriter, and returns the result of Write called with an empty trigger
    ''' list.
    ''' </summary>
    Public Function GeneraMDF2(targetfile As String, mysessioneo As LoggerSessionClass, myparteo As LoggerPartClass) As Boolean
        Dim sampleslist As New List(Of Acquisizione)
        sampleslist.Clear()

        Dim totalseconds As Double = (LogManager.TicksToMilliseconds(myparteo.Parte_DataFine.Ticks) - LogManager.TicksToMilliseconds(myparteo.Parte_DataInizio.Ticks)) / 1000

        Dim myWriter As New MDFWriter(targetfile, mysessioneo.Sessione_Intestazione, totalseconds, myparteo)
        Dim TriggerTimes As New List(Of String)

        Return myWriter.Write(TriggerTimes)
    End Function

    ''' <summary>
    ''' Flushes every part's time writer and channel writers so buffered samples reach their
    ''' underlying streams.
    ''' </summary>
    Public Sub FlushThemAll()
        For partNumber As Integer = 0 To Sessione_ParteCorrente
            SessionParts(partNumber).TimeBinaryWriter.Flush()
            For chncount As Integer = 0 To SessionParts(partNumber).conteggioCanaliLoggati - 1
                SessionParts(partNumber).ChannelsBinaryWriter(chncount).Flush()
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds up, field by field in the same order, the bytes SavingInBinaryWriter writes, using the
    ''' current stream lengths and the title's UTF-8 length.
    ''' </summary>
    Public Function DimensioneFileBinarioComplessivo() As Long
        Dim myAnswer As Long = 0
        myAnswer += 4

        myAnswer += 4

        Dim nomeintestazionebinary() As Byte = System.Text.Encoding.GetEncoding(65001).GetBytes(Sessione_Intestazione)
        myAnswer += 4
        myAnswer += nomeintestazionebinary.Length


        myAnswer += 8
        myAnswer += 8

        myAnswer += 4
        ' Per part: channel-table size field and bytes, then the channel count field.
        For partindex As Integer = 0 To Sessione_ParteCorrente
            Dim channelstructure() As Byte = {}
            SessionParts(partindex).CreateBinarySerializationOfChannelTable(channelstructure)
            myAnswer += 4
            myAnswer += channelstructure.Length
            myAnswer += 4
            With SessionParts(partindex)
                For i As Integer = 0 To .conteggioCanaliLoggati - 1

                    ' Per channel: the logged flag as 1 byte and the sample count as 4 bytes.
                    myAnswer += 1
                    myAnswer += 4

                    ' Both branches count a 1-byte flag and a 4-byte size, but only the first
                    ' channel also counts the time stream's length.
                    If i = 0 Then
                        myAnswer += 1
                        Dim dimensione As Int32 = CType(SessionParts(partindex).TimeBinaryWriter.BaseStream.Length, Int32)
                        myAnswer += 4
                        myAnswer += dimensione
                    Else
                        myAnswer += 1
                        myAnswer += 4
                    End If

                    Dim dimensione1 As Int32 = CType(SessionParts(partindex).ChannelsBinaryWriter(i).BaseStream.Length, Int32)
                    myAnswer += 4
                    myAnswer += dimensione1
                Next
            End With


            ' Start date, end date and duration take 8 bytes each, the trigger count 4 bytes, and
            ' each trigger offset 8 bytes.
            myAnswer += 8
            myAnswer += 8
            myAnswer += 8
            myAnswer += 4
            If SessionParts(partindex).LogTriggerTimeTicks.Length > 0 Then
                For a As Integer = 0 To SessionParts(partindex).LogTriggerTimeTicks.Length - 1
                    myAnswer += 8
                Next
            End If


        Next
        Return myAnswer
    End Function

    ''' <summary>
    ''' Synchronous export with header value 3, using BinaryWriter's typed writes for most fields;
    ''' its layout otherwise follows SavingInBinaryWriter. Any exception disposes the writer and
    ''' returns False.
    ''' </summary>
    Public Function ScriviFileBinarioComplessivo(nomefile As String) As Boolean
        Dim myBW As BinaryWriter = Nothing
        Try

            myBW = New BinaryWriter(New FileStream(nomefile, FileMode.Create, FileAccess.ReadWrite))

            Dim TimeStampDoInizioSessione_sec As Double = 0


            Dim version As Int32 = 3
            myBW.Write(version)

            Dim versionetipofile As Int32 = 1
            myBW.Write(versionetipofile)

            Dim nomeintestazionebinary() As Byte = System.Text.Encoding.GetEncoding(65001).GetBytes(Sessione_Intestazione)
            myBW.Write(nomeintestazionebinary.Length)
            myBW.Write(nomeintestazionebinary)

            myBW.Write(Sessione_DataInizioSessione.ToBinary)
            myBW.Write(Sessione_DataFineSessione.ToBinary)

            myBW.Write(Sessione_ParteCorrente + 1)
            For partindex As Integer = 0 To Sessione_ParteCorrente
                Dim channelstructure() As Byte = {}
                SessionParts(partindex).CreateBinarySerializationOfChannelTable(channelstructure)
                myBW.Write(channelstructure.Length)
                myBW.Write(channelstructure)
                myBW.Write(SessionParts(partindex).conteggioCanaliLoggati)
                ' Read once per part because every channel block repeats the same record count.
                Dim quantesamples As Int32 = SessionParts(partindex).Parte_Records
                With SessionParts(partindex)
                    For i As Integer = 0 To .conteggioCanaliLoggati - 1
                        Dim FlagcampioniLoggati As Boolean = True
                        myBW.Write(FlagcampioniLoggati)
                        myBW.Write(quantesamples)

                        If i = 0 Then
                            Dim flagtimestamp As Boolean = True
                            myBW.Write(flagtimestamp)
                            Dim dimensione As Int32 = CType(SessionParts(partindex).TimeBinaryWriter.BaseStream.Length, Int32)
                            myBW.Write(BitConverter.GetBytes(dimensione), 0, BitConverter.GetBytes(dimensione).Length)
                            AppUtilities.CopyStreamToWriter(SessionParts(partindex).TimeBinaryWriter, myBW)

                            'calcola il tempo assoluto del primo campione loggato
                            Try
                                ' After the copy it reads the first 8 bytes of the time stream as
                                ' a Double to get the first sample time; a failure is only printed
                                ' and does not stop the export.
                                Dim abytearray(7) As Byte
                                SessionParts(partindex).TimeBinaryWriter.Seek(0, SeekOrigin.Begin)
                                SessionParts(partindex).TimeBinaryWriter.BaseStream.Read(abytearray, 0, 8)
                                TimeStampDoInizioSessione_sec = BitConverter.ToDouble(abytearray, 0)
                            Catch ex As Exception
                                SuperDebugPrint(ex.Message)
                            End Try


                        Else
                            Dim flagtimestamp As Boolean = False
                            myBW.Write(flagtimestamp)
                            Dim dimensione As Int32 = 0
                            myBW.Write(dimensione)
                        End If


                        Dim dimensione1 As Int32 = CType(SessionParts(partindex).ChannelsBinaryWriter(i).BaseStream.Length, Int32)
                        myBW.Write(BitConverter.GetBytes(dimensione1), 0, BitConverter.GetBytes(dimensione1).Length)
                        AppUtilities.CopyStreamToWriter(SessionParts(partindex).ChannelsBinaryWriter(i), myBW)

                    Next

                End With
                myBW.Write(SessionParts(partindex).Parte_DataInizio.ToBinary)
                myBW.Write(SessionParts(partindex).Parte_DataFine.ToBinary)
                Dim totalseconds As Double = (LogManager.TicksToMilliseconds(SessionParts(partindex).Parte_DataFine.Ticks) - LogManager.TicksToMilliseconds(SessionParts(partindex).Parte_DataInizio.Ticks)) / 1000
                myBW.Write(totalseconds)
                myBW.Write(SessionParts(partindex).LogTriggerTimeTicks.Length)
                If SessionParts(partindex).LogTriggerTimeTicks.Length > 0 Then
                    For a As Integer = 0 To SessionParts(partindex).LogTriggerTimeTicks.Length - 1
                        myBW.Write((SessionParts(partindex).LogTriggerTimeTicks(a) - LogManager.TicksToMilliseconds(InizioLog.Ticks)) / 1000)
                    Next
                End If


                ' Needed here as well because the read above moved the time stream to its start;
                ' without this, new samples would overwrite existing ones.
                SessionParts(partindex).TimeBinaryWriter.Seek(0, SeekOrigin.End)
                For i As Integer = 0 To SessionParts(partindex).conteggioCanaliLoggati - 1
                    SessionParts(partindex).ChannelsBinaryWriter(i).Seek(0, SeekOrigin.End)
                Next

            Next
            ' Closing the writer also closes its FileStream, so the file is complete before True
            ' is returned.
            myBW.Close()

            Return True

        Catch ex As Exception
            ' Uses ?. because the exception may come from the FileStream constructor, before myBW
            ' has been assigned.
            myBW?.Dispose()
            Return False
        End Try
    End Function

End Class
End Namespace
