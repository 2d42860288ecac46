' Reads, edits and rewrites a text-based multi-table database file. The file has a ten-digit
' header length, a header of single-digit flag characters, two ten-column length fields, an index
' of TM| lines giving each table's byte span, and a data block of TN|, FN|, FT|, FS| and RE| lines
' closed by the TN|->! marker. ELVENODtbLoad decodes the file, decrypting through a remote agent
' when flagged, and rebuilds the table spans either from the index or by rescanning the data;
' older layouts are converted and written back. ELVENODtbSetActiveTable parses one table's span
' into the cellData grid, edits change that grid, and StoreActiveTable splices the reserialized
' text back into dataBuffer while shifting later spans. ELVENODtbSave flushes the active table,
' refreshes header flags from table contents, rebuilds the index and writes all parts in file
' order.
Imports System.IO
Imports LandaVik.StringModule
Imports LandaVik.FileModule
Imports GallaNor.ECT32AgentLibrary

''' <summary>
''' Holds one database at a time: raw header, index and data buffers, the byte span of every table
''' inside dataBuffer, and a parsed grid for the single active table. Public methods mostly report
''' problems through a False result and an Out_error code instead of throwing, and only one table is
''' ever parsed into memory, so every switch of table first writes pending edits back into
''' dataBuffer.
''' </summary>
Public Class EFITBaseNET
    Implements IDisposable

    ''' <summary>
    ''' Byte offsets into dataBuffer: StartPos is the T of the table's TN| line, DataStartPos its
    ''' first RE| line (0 while ScanTableData has seen none) and EndPos the last byte of the table,
    ''' normally the LF ending its last line.
    ''' </summary>
    Private Structure TableInfo
        Dim Name As String
        Dim StartPos As Integer
        Dim DataStartPos As Integer
        Dim EndPos As Integer
    End Structure

    ''' <summary>
    ''' One column of the active table as declared on its FN, FT and FS lines; FieldType 10 is
    ''' handled as text throughout, every other code as a number or flag.
    ''' </summary>
    Private Structure FieldInfo
        Dim Name As String
        Dim FieldType As Integer
        Dim Size As Integer
    End Structure

    ''' <summary>
    ''' Scratch values gathered during save before each is written as one digit into headerBuffer by
    ''' ELVENODtbSetFlag, so counts above 9 keep only their leading digit.
    ''' </summary>
    Private Structure HeaderFlags
        Dim HasLearn As Boolean
        Dim LearnHasStart As Boolean
        Dim LearnHasEnable As Boolean
        Dim HasReset As Boolean
        Dim HasDatalogger As Boolean
        Dim HasDiagOut As Boolean
        Dim HasDiagReset As Boolean
        Dim HasEngineOnOff As Boolean
        Dim HasDownloadAddresses As Boolean
        Dim HasConfig As Boolean
        Dim EcusOnMapCount As Byte
        Dim FwOnMapCount As Byte
        Dim HasDisplay As Boolean
        Dim HasChannelsAsapName As Boolean
        Dim SingleEcu As Boolean
        Dim MapInsideFw As Byte
        Dim SpecialKey As Byte
        Dim ProtocolVersion As Byte
        Dim HasDiagPush As Boolean
        Dim HasPrgKernelHeader As Boolean
        Dim Flag4 As Byte
        Dim Flag5 As Byte
        Dim Flag6 As Byte
        Dim LoggableType As Byte
    End Structure

    ''' <summary>
    ''' Sort key for a numeric column together with the zero-based record position it came from, so
    ''' whole rows can be reordered once the keys are sorted.
    ''' </summary>
    Private Structure NumericSortItem
        Dim Value As Double
        Dim Index As Integer
    End Structure

    Private Structure RangeInfo
        Dim StartValue As Integer
        Dim LengthValue As Integer
        Dim EndValue As Integer
    End Structure

    ''' <summary>
    ''' Same as NumericSortItem, for columns of FieldType 10.
    ''' </summary>
    Private Structure StringSortItem
        Dim Value As String
        Dim Index As Integer
    End Structure

    ''' <summary>
    ''' Starts from the detector result at load and is then replaced by header flag 11: 2 selects
    ''' UTF-8, any other value code page 1252; every buffer-to-text conversion uses it.
    ''' </summary>
    Private fileEncoding As System.Text.Encoding
    Protected disposed As Boolean
    ''' <summary>
    ''' Columns of the active table, 1-based; element 0 stays empty so tableFields(i) describes
    ''' column i of cellData.
    ''' </summary>
    Private tableFields() As FieldInfo
    ''' <summary>
    ''' Element 0 is unused. Tables are 1-based and ELVENODtbTablesCount is the last valid index.
    ''' </summary>
    Private tables() As TableInfo
    ''' <summary>
    ''' Active table as cellData(field, record); row 0 and column 0 are unused, so UBound(cellData,
    ''' 1) is the field count and records run from 1 to UBound(cellData, 2).
    ''' </summary>
    Private cellData(,) As String
    ''' <summary>
    ''' Kept from the last load or set through ELVENODtbSetNewParola; ELVENODtbSave encrypts with it
    ''' when header flag 3 is 1.
    ''' </summary>
    Private password As String
    ''' <summary>
    ''' Set only at the end of a successful load pass; most public methods refuse with error 100
    ''' while it is False.
    ''' </summary>
    Private isLoaded As Boolean
    ''' <summary>
    ''' Target of ELVENODtbSave; stays empty for the built-in database, and an empty name makes save
    ''' return without writing.
    ''' </summary>
    Private databaseFileName As String
    ''' <summary>
    ''' Byte counts taken from the two ten-column length fields that follow the header.
    ''' </summary>
    Private indexLength As Integer
    Private dataLength As Integer
    ''' <summary>
    ''' Index text of TM|name|start|datastart|end lines, one per table; rebuilt from tables() by
    ''' BuildTableIndex on each save.
    ''' </summary>
    Private indexBuffer() As Byte
    ''' <summary>
    ''' Table text from the first TN| line through the closing TN|-&gt;! marker; all positions in
    ''' tables() are offsets into this buffer.
    ''' </summary>
    Private dataBuffer() As Byte
    ''' <summary>
    ''' Scratch copy used while splicing a reserialized table or cutting a table out of dataBuffer.
    ''' </summary>
    Private workBuffer() As Byte
    ''' <summary>
    ''' Header bytes, one ASCII digit per flag position; save forces its last two bytes to CR LF.
    ''' </summary>
    Private headerBuffer() As Byte
    Private headerLength As Integer
    ''' <summary>
    ''' Current record of the active table: 1 is the first record, 0 lies before it after
    ''' MovePrevious, and -1 means past the end or no active table.
    ''' </summary>
    Private recordPointer As Integer

    ''' <summary>
    ''' Gates ELVENODtbSave, which returns at once while this is False; set by every editing method.
    ''' </summary>
    Public DtbHasChanged As Boolean
    ''' <summary>
    ''' Tells StoreActiveTable that cellData must be serialized back into dataBuffer; cleared once
    ''' that is done.
    ''' </summary>
    Public TableHasChanged As Boolean
    Public ELVENOCurrentTableIndex As Integer
    Public ELVENOCurrentTableName As String
    Public ELVENODtbTablesCount As Integer
    Public ELVENODtbTableFieldsCount As Integer
    ''' <summary>
    ''' Set True at the start of each search and False only when a matching record is found.
    ''' </summary>
    Public ELVENODtbTableRecordsNoMatch As Boolean
    Public ELVENODtbTableRecordsCount As Integer
    ''' <summary>
    ''' Eof and Bof mirror the pointer moves; MoveLast sets Eof at once, while MoveNext sets it only
    ''' after stepping past the last record.
    ''' </summary>
    Public ELVENODtbTableRecordsEof As Boolean
    Public ELVENODtbTableRecordsBof As Boolean
    ''' <summary>
    ''' Set when the header asks for encryption and a password was supplied, whether or not the
    ''' agent could be reached.
    ''' </summary>
    Public Encrypted As Boolean
    Public RequestedDatabaseFileName As String
    ''' <summary>
    ''' Analizza ed estrae le informazioni da file database
    ''' </summary>
    ''' <param name="Filename">Nome completo file database</param>
    ''' <param name="Criptok">Password cifratura file</param>
    ''' <returns>Result file caricamento file</returns>
    Public Function ELVENODtbLoad(ByVal Filename As String, Optional ByRef Criptok As String = "") As Boolean
        Dim dimensionidb As String, idtk As String
        Dim Conevrte As Boolean, campo As Byte, Encryptd As Boolean, Rigaok As Boolean
        Dim DaAggiornare As Boolean, i As Integer
        Dim j As Integer, bytesletti As Integer, Filebuffer() As Byte, posizionefine As Integer
        Dim carattere As String, stringatest As String
        Dim posizionecaratteretabella As Integer, posizionecaratterefine As Integer, posizionestringatest As Integer

        ' Any runtime error, such as declared lengths running past the end of the file, jumps to
        ' uscita, which either restarts parsing in conversion mode or gives up.
        On Error GoTo uscita
        ELVENODtbLoad = False
        Encrypted = False
        RequestedDatabaseFileName = Filename
        ' Reset once per call; ScanTableData and ParseTableIndex only grow tables with ReDim
        ' Preserve from here.
        ReDim tables(0)
        j = 0
        ' Initial guess used to read the ten-digit header length; replaced below once header flag
        ' 11 is known.
        fileEncoding = TorriRix.TextFileEncodingDetector.DetectTextFileEncoding(Filename)
inizio:
        ' At most four passes share one counter, because Resume inizio and Continue Do both
        ' re-enter this loop without resetting j; a pass ends by returning, by retrying in
        ' conversion mode, or by reading back the file it has just rewritten.
        Do While j < 4
            j = j + 1
            databaseFileName = ""
            isLoaded = False
            ELVENOCurrentTableIndex = 0
            ELVENOCurrentTableName = ""
            ReDim Filebuffer(-1)
            ' With no file name a built-in database is used, laid out exactly as a saved file: a
            ' 1014-byte header (1012 digits plus CR LF), then index length 21 and data length 235,
            ' one 21-byte TM| line giving the only table the span 0 to 228, and 235 data bytes
            ' whose last six, 229 to 234, are the TN|->! marker.
            If Filename = "" Then
                Dim cstring As String = "0000001014" & "20201600002000000000000001" & New String("0"c, 986) & vbCrLf &
                    "        21       235" & vbCrLf &
                    "TM|TabCan|0|206|228" & vbCrLf &
                    "TN|TabCan" & vbCrLf &
                    "FN|ID|CanAdr|Descrizione|ColoreTestoMisure|ColoreSfondoMisure|ColoreTestoValori|ColoreSfondoValori|SingleECU|AnswerToLearnReset|TestIdDevice" & vbCrLf &
                    "FT|4|4|10|4|4|4|4|1|10|1" & vbCrLf &
                    "FS|4|4|50|4|4|4|4|1|255|1" & vbCrLf &
                    "RE|1|0||0|0|0|0|-1||0" & vbCrLf &
                    "TN|->!"
                Filebuffer = fileEncoding.GetBytes(cstring)
            Else
                ' A missing file returns False before any state except tables and the encoding has
                ' been touched.
                If Not File.Exists(Filename) Then Exit Function
                Filebuffer = My.Computer.FileSystem.ReadAllBytes(Filename)
            End If
            posizionefine = 0
            bytesletti = Filebuffer.Length
            ' The first ten bytes must read as a number giving the header length; otherwise the
            ' whole file, from byte 0, is taken as data on the conversion path.
            If bytesletti > 10 Then
                dimensionidb = fileEncoding.GetString(Filebuffer, posizionefine, 10)
                If Not IsNumeric(dimensionidb) Then GoTo cnvtdbase
                posizionefine = posizionefine + 10
            Else
                dimensionidb = "0000000000"
            End If
            ' Files of ten bytes or less get headerLength 0, and the size test below then ends the
            ' load with False.
            headerLength = Val(dimensionidb)
            ' The file must be longer than the header plus its ten-digit length field, otherwise
            ' the load fails.
            If bytesletti > headerLength + 10 Then
                ReDim headerBuffer(headerLength - 1)
                Array.Copy(Filebuffer, posizionefine, headerBuffer, 0, headerBuffer.Length)
                posizionefine = posizionefine + headerLength
                ' Flag 11 selects how every later byte block is decoded and encoded.
                campo = ELVENODtbGetFlag(11)

                Select Case campo
                    Case 1
                        fileEncoding = System.Text.Encoding.GetEncoding(1252)
                    Case 2
                        fileEncoding = System.Text.Encoding.UTF8
                    Case Else
                        fileEncoding = System.Text.Encoding.GetEncoding(1252)
                End Select
                ' Flag 0 below 2 means no length fields or index are read: the bytes after the
                ' header are taken as data and rescanned.
                campo = ELVENODtbGetFlag(0)
                Encryptd = ELVENODtbGetFlag(1)
                Encryptd = ELVENODtbGetFlag(2)
                If (campo < 2) Or (Conevrte) Then
' Conversion path: the header becomes 1014 ASCII zeros (byte 48), every byte after posizionefine
' becomes data, and indexBuffer only gets a placeholder size because the real index is rebuilt
' later from the data.
cnvtdbase:
                    Conevrte = True
                    headerLength = 1014
                    ReDim headerBuffer(headerLength - 1)
                    For i = 0 To UBound(headerBuffer)
                        headerBuffer(i) = 48
                    Next
                    ReDim dataBuffer(bytesletti - posizionefine - 1)

                    Array.Copy(Filebuffer, posizionefine, dataBuffer, 0, dataBuffer.Length)

                    posizionefine = posizionefine + dataBuffer.Length
                    dataLength = UBound(dataBuffer) - 1

                    ReDim indexBuffer(100)
                    indexLength = UBound(indexBuffer) - 1
                    GoTo Elabora
                Else

                    ' Current layout: two ten-character fields follow the header, index length
                    ' first, then data length; if Caratteri_proibiti returns True for a field
                    ' cleaned by PULISCI_STRINGA and tested against the digits, the file is
                    ' handled by conversion instead.
                    idtk = fileEncoding.GetString(Filebuffer, posizionefine, 10)
                    posizionefine = posizionefine + 10
                    If Caratteri_proibiti(Trim(PULISCI_STRINGA(idtk, False, False)), "0123456789") Then
                        Conevrte = True
                        GoTo cnvtdbase
                    Else
                        indexLength = Val(Trim(PULISCI_STRINGA(idtk, False, False)))

                    End If
                    idtk = fileEncoding.GetString(Filebuffer, posizionefine, 10)
                    posizionefine = posizionefine + 10
                    If Caratteri_proibiti(Trim(PULISCI_STRINGA(idtk, False, False)), "0123456789") Then
                        Conevrte = True
                        GoTo cnvtdbase
                    Else
                        dataLength = Val(Trim(PULISCI_STRINGA(idtk, False, False)))

                    End If
                    ' Skips the CR LF that ELVENODtbSave writes after the two length fields.
                    posizionefine = posizionefine + 2
                    ' If the declared lengths run past the end of the file, Array.Copy raises an
                    ' error and uscita retries in conversion mode, unless flag 3 marks the file as
                    ' encrypted.
                    ReDim indexBuffer(indexLength - 1)

                    Array.Copy(Filebuffer, posizionefine, indexBuffer, 0, indexBuffer.Length)
                    posizionefine = posizionefine + indexBuffer.Length
                    ReDim dataBuffer(dataLength - 1)

                    Array.Copy(Filebuffer, posizionefine, dataBuffer, 0, dataBuffer.Length)
                    posizionefine = posizionefine + dataBuffer.Length
                End If
Elabora:
                If bytesletti > headerLength + 10 Then

                    ' Decryption runs only when flag 3 is 1 and a password was supplied; with flag
                    ' 3 set but no password the buffers stay encrypted and the terminator check
                    ' below fails the load.
                    If ELVENODtbGetFlag(3) = 1 And Len(Criptok) > 0 Then
                        Encrypted = True

                        Dim Tm32 As Remotable32AgentStartStop.Remotable32AgentStartStopClass = Nothing

                        Dim Tremo32 As Remotable32AgentInterface.IRemotable32AgentInterface = Nothing

                        Inizializzazione32AgentRemoting(Tm32, Tremo32)
                        Dim tmpbuffer() As Byte
                        ReDim tmpbuffer(-1)
                        ' A converted file has no separate index, so only the data block is
                        ' decrypted; otherwise both index and data are passed to the agent.
                        If campo < 2 Then

                            ' If the agent could not be created, the buffers stay as read, and the
                            ' terminator check below decides whether loading can go on.
                            If Tremo32 IsNot Nothing Then _
Tremo32.BlowFishDecrypt(Criptok, dataBuffer, dataBuffer)

                            fileEncoding.GetString(dataBuffer)

                        Else

                            If Tremo32 IsNot Nothing Then _
Tremo32.BlowFishDecrypt(Criptok, indexBuffer, indexBuffer)

                            fileEncoding.GetString(indexBuffer)

                            If Tremo32 IsNot Nothing Then _
Tremo32.BlowFishDecrypt(Criptok, dataBuffer, dataBuffer)

                            fileEncoding.GetString(dataBuffer)
                        End If

                        Tremo32 = Nothing
                        Tm32.Dispose()
                        Tm32 = Nothing

                    End If
                    ' A password supplied for a file whose flag 3 is 0 makes the load fail rather
                    ' than being ignored.
                    If ELVENODtbGetFlag(3) = 0 And Len(Criptok) > 0 Then Exit Function

                    password = Criptok

                    stringatest = fileEncoding.GetString(dataBuffer)

                    ' Drops any bytes before the first TN| line and returns their count, which
                    ' ParseTableIndex later subtracts from every stored position.
                    TrimToFirstTable(dataBuffer, posizionecaratteretabella)

                    TrimTrailingBlanks(dataBuffer)
                    ' Reads the last six printable bytes, skipping anything at or below code 32,
                    ' and returns the index of the last printable byte.
                    carattere = LastSixCharacters(dataBuffer, posizionecaratterefine)
                    If Len(carattere) < 6 Then Exit Function
                    ' True when more than five bytes at or below code 32 still follow the last
                    ' printable byte after CR, LF and space were trimmed.
                    Rigaok = posizionecaratterefine < UBound(dataBuffer) - 5
                    ' Data must end with TN|->!; an unencrypted file gets one more pass in
                    ' conversion mode, while an encrypted one fails at once because a rescan
                    ' cannot repair wrong decryption.
                    If carattere <> "TN|->!" Or Rigaok Then
                        If ELVENODtbGetFlag(3) = 0 Then
                            If Not Conevrte Then
                                Conevrte = True
                                ' Starts the next pass, which reads the file from disk again with
                                ' Conevrte already True.
                                Continue Do
                            End If
                        Else
                            Exit Function
                        End If
                    End If
                    If Conevrte Then
                        ' In conversion mode the data is decoded and, when TN| is not at the very
                        ' start, encoded again with the current encoding.
                        stringatest = fileEncoding.GetString(dataBuffer, 0, UBound(dataBuffer) + 1)
                        posizionestringatest = InStr(stringatest, "TN|")
                        If posizionestringatest > 1 Then

                            dataBuffer = fileEncoding.GetBytes(stringatest)

                        End If
                    End If
                    ' Converted data has no trustworthy index, so table spans are found by
                    ' scanning the text, flags are derived from the table names, and every table
                    ' is reserialized into the canonical form; otherwise the stored index supplies
                    ' the spans.
                    If campo < 2 Or Conevrte Then
                        ScanTableData()
                        SetFlagsFromTables(Filename, Criptok)
                        RebuildAllTables()
                    Else
                        ' posizionecaratteretabella is the number of bytes TrimToFirstTable cut
                        ' from the front, so index positions are shifted back to match the trimmed
                        ' buffer.
                        ParseTableIndex(posizionecaratteretabella)
                    End If
                    ' A pass that reaches here counts as loaded, with no table active; later
                    ' passes repeat these assignments.
                    databaseFileName = Filename
                    isLoaded = True
                    ELVENODtbLoad = True
                    ELVENOCurrentTableIndex = 0
                    ELVENOCurrentTableName = ""
                    ELVENODtbTableRecordsCount = 0
                    ' Pointer -1 with both Bof and Eof set marks that no table is active yet;
                    ' ELVENODtbSetActiveTable must be called before reading records.
                    recordPointer = -1
                    ELVENODtbTableRecordsBof = True
                    ELVENODtbTableRecordsEof = True
                    DtbHasChanged = False
                    TableHasChanged = False
                    ' The backup is taken on the first pass only, before the file can be rewritten
                    ' by the upgrade below.
                    If Filename <> "" AndAlso Not DaAggiornare Then BackupFile(Filename)
                    ' Flags 0, 1 and 2 are compared with the 2, 0, 2 that ELVENODtbSave writes:
                    ' for example 1,x,x or 2,0,1 marks the file for rewriting, while 2,0,2 or
                    ' 2,1,0 does not.
                    If Not DaAggiornare Then
                        If ELVENODtbGetFlag(0) < 2 Then
                            DaAggiornare = True
                        Else
                            If ELVENODtbGetFlag(0) = 2 Then
                                If ELVENODtbGetFlag(1) < 0 Then
                                    DaAggiornare = True
                                Else
                                    If ELVENODtbGetFlag(1) = 0 Then
                                        If ELVENODtbGetFlag(2) < 2 Then
                                            DaAggiornare = True
                                        End If
                                    End If

                                End If
                            End If
                        End If
                    Else
                        ' Second pass after a rewrite: the flag is cleared so the function returns
                        ' instead of saving again.
                        DaAggiornare = False
                    End If

                    ' The file is rewritten only when it has a name, is writable and needs an
                    ' upgrade or conversion; after saving, Conevrte is cleared and the loop reads
                    ' the saved file again, and every other branch returns the result already set.
                    If databaseFileName <> "" Then
                        If Not IsFileReadOnly(databaseFileName) Then
                            If DaAggiornare Or Conevrte Then
                                DtbHasChanged = True
                                Call ELVENODtbSave()
                                Conevrte = False
                            Else
                                Exit Function
                            End If
                        Else
                            Exit Function
                        End If
                    Else
                        Exit Function
                    End If

                Else
                    Exit Function
                End If
            Else
                Exit Function
            End If
        Loop


        Exit Function
' Error handler: an unencrypted file that was not yet being converted restarts at inizio in
' conversion mode; otherwise the function ends with whatever result had been set, False unless a
' pass had completed.
uscita:
        If ELVENODtbGetFlag(3) = 0 Then
            If Not Conevrte Then
                Conevrte = True
                Resume inizio
            End If
        End If
        Resume Exit_fn
        Resume Next
Exit_fn:
    End Function
    ''' <summary>
    ''' Recupera il nome e percorso del file database attivo
    ''' </summary>
    ''' <param name="Out_error">Numero di errore</param>
    ''' <returns>Percorso e nome del file</returns>
    Function ELVENODtbGetDatabaseFileName(Optional ByRef Out_error As Integer = 0) As String
        'Leggo nome file associato al database attivo
        If Not isLoaded Then
            ' Error 100 means no database is loaded.
            Out_error = 100
            ELVENODtbGetDatabaseFileName = ""
        Else
            ELVENODtbGetDatabaseFileName = databaseFileName
        End If
    End Function
    ''' <summary>
    ''' Imposta nome e percorso file database attivo 
    ''' </summary>
    ''' <param name="Nome">Percorso e nome file</param>
    ''' <param name="Out_error">Numero di errore</param>
    ''' <returns>Result comando</returns>
    Function ELVENODtbSetDatabaseFileName(ByVal Nome As String, Optional ByRef Out_error As Integer = 0) As Boolean
        ELVENODtbSetDatabaseFileName = False
        If Not isLoaded Then
            Out_error = 100
        Else
            ' Only changes where the next ELVENODtbSave writes; nothing is written here.
            databaseFileName = Nome
            ELVENODtbSetDatabaseFileName = True
        End If
    End Function
    ''' <summary>
    ''' Imposta la tabella attiva per operazioni successive su dati tabella
    ''' </summary>
    ''' <param name="Nometabella">Nome tabella</param>
    ''' <param name="Out_error">Numero di errore</param>
    ''' <param name="ForceExecution">Esegui il comando anche senza database attivo</param>
    ''' <returns>Result comando</returns>
    Function ELVENODtbSetActiveTable(ByVal Nometabella As String, Optional ByRef Out_error As Integer = 0, Optional ByRef ForceExecution As Boolean = False) As Boolean
        Dim Indice As Integer, campi() As String, acampi() As String, i As Integer
        Dim puntbuffer As Integer, puntatorefinetabella As Integer, stringaBuff As String
        Dim j As Integer, tablename As Integer, nrecord As Integer, ncampi As Integer
        Dim campo As String, l100 As Integer
        Dim MaxTableIndex As Integer
        Dim Tableindex As Integer
        ' Reselecting the active table keeps the cached cellData, including unsaved edits, and
        ' only rewinds the pointer to record 1.
        If ELVENOCurrentTableName = Nometabella Then
            Indice = ELVENOCurrentTableIndex
        Else
            ' Pending edits of the previous table must reach dataBuffer before cellData is
            ' replaced.
            Call StoreActiveTable()

            Dim arrac(0) As String
            ELVENODtbSetActiveTable = False
            ' ForceExecution lets RebuildAllTables select tables during loading, before isLoaded
            ' becomes True.
            If Not isLoaded And Not ForceExecution Then
                Out_error = 100

                Exit Function
            End If
            MaxTableIndex = ELVENODtbTablesCount
            ' Exact, case-sensitive name match over the 1-based tables array.
            For Tableindex = 1 To MaxTableIndex
                If tables(Tableindex).Name = Nometabella Then
                    tablename = Tableindex
                    Exit For
                End If
            Next
            ' An unknown name leaves no table active and clears the grid and fields, so record
            ' methods then fail with error 20.
            If tablename = 0 Then
                ELVENOCurrentTableIndex = 0
                ELVENOCurrentTableName = ""
                ELVENODtbTableFieldsCount = 0
                ELVENODtbTableRecordsCount = 0
                ReDim cellData(0, 0)
                ReDim tableFields(0)

                recordPointer = -1
                ELVENODtbTableRecordsBof = True
                ELVENODtbTableRecordsEof = True
                Out_error = 19

                Exit Function
            End If

            ReDim cellData(0, 0)
            'Copio la struttura dichiarativa tabella nella matrice campi()
            For Tableindex = 1 To UBound(tables)
                If tables(Tableindex).Name = Nometabella Then
                    puntbuffer = tables(Tableindex).StartPos
                    puntatorefinetabella = tables(Tableindex).EndPos
                    Indice = Tableindex
                    Exit For
                End If
            Next Tableindex
            If Indice = 0 Then

                Out_error = 20
                Exit Function
            End If

            ' Decodes the table's whole byte span, StartPos through EndPos inclusive, and splits
            ' it into lines: element 0 is the TN| line, 1 to 3 the declaration lines and the rest
            ' records.
            acampi = Split(fileEncoding.GetString(dataBuffer, puntbuffer, puntatorefinetabella - puntbuffer + 1), vbCrLf, , vbTextCompare)
            ' At least the TN, FN, FT and FS lines must be present, otherwise the table loads with
            ' no fields or records.
            If UBound(acampi) >= 3 Then
                ' FT and FS write into the array sized by the FN case, so FN has to come first, as
                ' SerializeActiveTable writes it.
                For i = 1 To 3
                    stringaBuff = acampi(i)
                    campo = Left(stringaBuff, 2)
                    Select Case campo
                        Case "FN"
                            campi = Split(stringaBuff, "|", , vbTextCompare)
                            ' Element 0 of the split is the FN prefix, so UBound gives the field
                            ' count.
                            ELVENODtbTableFieldsCount = UBound(campi)
                            ReDim tableFields(ELVENODtbTableFieldsCount)
                            For l100 = 1 To UBound(campi)
                                tableFields(l100).Name = campi(l100)
                            Next l100

                        Case "FT"
                            campi = Split(stringaBuff, "|", , vbTextCompare)
                            For l100 = 1 To UBound(campi)
                                tableFields(l100).FieldType = Val(campi(l100))
                            Next l100

                        Case "FS"
                            campi = Split(stringaBuff, "|", , vbTextCompare)
                            For l100 = 1 To UBound(campi)
                                tableFields(l100).Size = Val(campi(l100))
                            Next l100
                    End Select
                Next i
                ' Rows start at 3000 and grow in steps of 3000 as records are read.
                ReDim cellData(ELVENODtbTableFieldsCount, 3000)
                'Passo a catturare  i record
                For j = 4 To UBound(acampi) - 1
                    campi = Split(acampi(j), "|", , vbTextCompare)
                    nrecord = nrecord + 1
                    If nrecord > UBound(cellData, 2) Then ReDim Preserve cellData(UBound(cellData, 1), UBound(cellData, 2) + 3000)
                    ncampi = CShort(UBound(campi)) 'Controllo che il numero dei campi dichiarati sia inferiore o uguale a quelli 
                    ' Values beyond the declared field count are dropped; a record with fewer
                    ' values leaves its remaining cells as Nothing.
                    If ncampi > ELVENODtbTableFieldsCount Then ncampi = ELVENODtbTableFieldsCount 'contenuti nel record.Caso di errore di allineamento file o altro problema
                    For i = 1 To ncampi
                        cellData(i, nrecord) = campi(i)
                    Next i
                Next j
            End If
            ' Trims the grid to the records found, so an empty table keeps only row 0 and
            ' UBound(cellData, 2) equals the record count.
            If nrecord >= 0 Then
                ReDim Preserve cellData(UBound(cellData, 1), nrecord)
            End If
            ELVENODtbTableRecordsCount = nrecord
        End If
        ELVENODtbSetActiveTable = True

        ELVENOCurrentTableName = Nometabella
        ELVENOCurrentTableIndex = Indice
        ' Any successful selection, cached or freshly parsed, puts the pointer on record 1.
        recordPointer = 1
        ELVENODtbTableRecordsEof = False
        ELVENODtbTableRecordsBof = False


    End Function
    ''' <summary>
    ''' Legge il valore di un campo del record attualmente attivo
    ''' </summary>
    ''' <param name="In_IDFieldName">Nome del campo ID da usare per il riconoscimento del record da usare</param>
    ''' <param name="In_RigaID">Valore campo ID da usare come chiave</param>
    ''' <param name="In_ValueFieldName">Nome del campo di cui si vuole leggere il valore</param>
    ''' <param name="Out_CampoRisultato">Risultato della lettura</param>
    ''' <param name="Out_RX">Indice del record rispetto la matrice interna di dati tabella</param>
    ''' <param name="Out_CX">Indice del campo rispetto alla matrice interna i dati tabella</param>
    ''' <param name="Out_error">Numero di errore</param>
    ''' <returns>Result comando</returns>
    Function ELVENODtbTableGetCell(ByVal In_IDFieldName As String, ByVal In_RigaID As String, ByVal In_ValueFieldName As String, ByRef Out_CampoRisultato As String, ByRef Out_RX As Integer, ByRef Out_CX As Integer, ByRef Out_error As Integer) As Boolean
        Dim partenza As Integer
        Dim c As String, crproc As Integer, RFINALE_proc As Integer, RPOINTER_PROC As Integer, COLFIDnumber As Integer, COLVALnumber As Integer

        ' Stays True unless a matching record is found.
        ELVENODtbTableRecordsNoMatch = True

        ELVENODtbTableGetCell = False
        Out_CampoRisultato = ""
        If Not isLoaded Then
            Out_error = 100
            Exit Function
        End If

        ' Finds both columns by exact name; each column can match only one branch, so passing the
        ' same name for ID and value ends with error 2.
        crproc = UBound(cellData, 1)
        For RPOINTER_PROC = 1 To crproc
            c = tableFields(RPOINTER_PROC).Name
            If c = In_IDFieldName Then 'Trovato il nome chiave 
                COLFIDnumber = RPOINTER_PROC
            ElseIf c = In_ValueFieldName Then 'Trovato il nome del campo valori
                COLVALnumber = RPOINTER_PROC
            End If
            If COLFIDnumber > 0 And COLVALnumber > 0 Then Exit For
        Next RPOINTER_PROC

        If COLFIDnumber = 0 Then
            Out_error = 1
        ElseIf COLVALnumber = 0 Then
            Out_error = 2
        ElseIf recordPointer >= 0 Then

            ' Searches circularly from the current record: with five records and the pointer on 3
            ' the order is 3, 4, 5, 1, 2; on a match the pointer stays on that record.
            RFINALE_proc = UBound(cellData, 2)
            partenza = recordPointer

            For recordPointer = partenza To RFINALE_proc
                If cellData(COLFIDnumber, recordPointer) = In_RigaID Then
                    Out_CampoRisultato = cellData(COLVALnumber, recordPointer)
                    Out_RX = recordPointer
                    Out_CX = COLVALnumber
                    ELVENODtbTableRecordsNoMatch = False

                    ELVENODtbTableGetCell = True
                    Exit Function
                End If
            Next recordPointer
            For recordPointer = 1 To partenza - 1
                If cellData(COLFIDnumber, recordPointer) = In_RigaID Then
                    Out_CampoRisultato = cellData(COLVALnumber, recordPointer)
                    Out_RX = recordPointer
                    Out_CX = COLVALnumber
                    ELVENODtbTableRecordsNoMatch = False
                    ELVENODtbTableGetCell = True
                    Exit Function
                End If
            Next recordPointer

            ' Error 7 when no record holds the key; after both loops the pointer is back at its
            ' starting record.
            Out_error = 7
        End If

    End Function
    ''' <summary>
    ''' Modifica un campo del record attualmente attivo
    ''' </summary>
    ''' <param name="In_RigaID">Valore chiave da usare per riconoscere il record da usare</param>
    ''' <param name="In_IDFieldName">Nome campo chiave</param>
    ''' <param name="In_ValueFieldName">Nome del campo da modificare</param>
    ''' <param name="In_Valore">Nuovo valore</param>
    ''' <param name="Out_RX">Indice record</param>
    ''' <param name="Out_CX">Indice del campo rispetto al numero di campi del record</param>
    ''' <param name="Out_error">Numero di errore</param>
    ''' <returns>Result comando</returns>
    Function ELVENODtbTableSetCell(ByRef In_RigaID As String, ByRef In_IDFieldName As String, ByRef In_ValueFieldName As String, ByRef In_Valore As String, ByRef Out_RX As Integer, ByRef Out_CX As Integer, ByRef Out_error As Integer) As Boolean
        Dim Risultato As String
        Risultato = ""


        ELVENODtbTableSetCell = False
        If Not isLoaded Then
            Out_error = 100
            Exit Function
        End If

        ' Reuses ELVENODtbTableGetCell to locate the record, which also moves the pointer to it.
        If Not ELVENODtbTableGetCell(In_IDFieldName, In_RigaID, In_ValueFieldName, Risultato, Out_RX, Out_CX, Out_error) Then Exit Function
        ' Writes at the row and column that ELVENODtbTableGetCell returned.
        cellData(Out_CX, Out_RX) = In_Valore

        ELVENODtbTableSetCell = True
    End Function
    ''' <summary>
    ''' Recupera il record attualmente attivo
    ''' </summary>
    ''' <param name="In_RigaCorrente">Indice del record da recuperare</param>
    ''' <param name="Out_ArrayRecord">Matrice contenente tutti i valori del record</param>
    ''' <param name="Out_error">Numero di errore</param>
    ''' <returns>Result comando</returns>
    Function ELVENODtbTableGetRecord(ByRef In_RigaCorrente As Integer, ByRef Out_ArrayRecord() As String, Optional ByRef Out_error As Integer = 0) As Boolean
        Dim RFINALE_proc As Integer, r1 As Integer, a As Integer

        ELVENODtbTableGetRecord = False
        If Not isLoaded Then
            Out_error = 100
            Exit Function

        ElseIf ELVENOCurrentTableIndex = 0 Then
            Out_error = 20
            Exit Function

        ElseIf ELVENODtbTableRecordsCount = 0 Then
            Out_error = 21
            Exit Function

        ElseIf In_RigaCorrente < 1 Then
            Out_error = 10
            Exit Function
        End If

        ' The upper limit is the grid's last record index, which matches the record count after
        ' ELVENODtbSetActiveTable.
        RFINALE_proc = UBound(cellData, 2)

        If In_RigaCorrente > RFINALE_proc Then
            Out_error = 11
            Exit Function
        End If

        r1 = UBound(cellData, 1)
        ' The output array is 1-based like the grid; element 0 is left empty.
        ReDim Out_ArrayRecord(r1)
        For a = 1 To r1
            Out_ArrayRecord(a) = cellData(a, In_RigaCorrente)
        Next a

        ELVENODtbTableGetRecord = True
    End Function
    ''' <summary>
    ''' Aggiorna il record attualmente attivo
    ''' </summary>
    ''' <param name="In_RigaCorrente">Indice del record da aggiornare</param>
    ''' <param name="In_ArrayRecord">Matrice dei valori da inserire nel record</param>
    ''' <param name="Out_error">Numero di errore</param>
    ''' <returns>Result comando</returns>
    Function ELVENODtbTableSetRecord(ByRef In_RigaCorrente As Integer, ByRef In_ArrayRecord() As String, Optional ByRef Out_error As Integer = 0) As Boolean
        Dim a As Integer
        ELVENODtbTableSetRecord = False
        If Not isLoaded Then
            Out_error = 100
            Exit Function
        ElseIf ELVENOCurrentTableIndex = 0 Then
            Out_error = 20
            Exit Function

        ElseIf ELVENODtbTableRecordsCount = 0 Then
            Out_error = 21
            Exit Function
        ElseIf In_RigaCorrente < 1 Then
            Out_error = 10
            Exit Function

        ElseIf In_RigaCorrente > ELVENODtbTableRecordsCount Then
            Out_error = 11
            Exit Function
        ElseIf ELVENODtbTableFieldsCount <> UBound(In_ArrayRecord) Then
            Out_error = 31
            Exit Function
        End If


        For a = 1 To ELVENODtbTableFieldsCount
            cellData(a, In_RigaCorrente) = In_ArrayRecord(a)
        Next a
        TableHasChanged = True
        ' The record is serialized into dataBuffer straight away rather than on the next table
        ' switch.
        StoreActiveTable()
        DtbHasChanged = True

        ELVENODtbTableSetRecord = True

    End Function
    ''' <summary>
    ''' Recupera tutti i valori di tutti record della tabella attiva
    ''' </summary>
    ''' <param name="Out_ArrayFieldName">Matrice nomi dei campi</param>
    ''' <param name="Out_ArrayFieldType">Matrice del tipo dei campi</param>
    ''' <param name="Out_ArrayFieldSize">Matrice delle dimensioni dei campi</param>
    ''' <param name="Out_MatrixRecord">Matrice dei dati contenuti</param>
    ''' <param name="Out_error">Numero di errore</param>
    ''' <returns>Result comando</returns>
    Function ELVENODtbTableGetRecordMatrix(ByRef Out_ArrayFieldName() As String, ByRef Out_ArrayFieldType() As Integer, ByRef Out_ArrayFieldSize() As Integer, ByRef Out_MatrixRecord(,) As String, Optional ByRef Out_error As Integer = 0) As Boolean
        Dim l200 As Integer
        ELVENODtbTableGetRecordMatrix = False
        If Not isLoaded Then

            Out_error = 100
            Exit Function

        ElseIf ELVENOCurrentTableIndex = 0 Then
            Out_error = 20
            Exit Function
        End If
        ReDim Out_ArrayFieldName(ELVENODtbTableFieldsCount)
        ReDim Out_ArrayFieldType(ELVENODtbTableFieldsCount)
        ReDim Out_ArrayFieldSize(ELVENODtbTableFieldsCount)
        For l200 = 1 To ELVENODtbTableFieldsCount
            Out_ArrayFieldName(l200) = tableFields(l200).Name
            Out_ArrayFieldType(l200) = tableFields(l200).FieldType
            Out_ArrayFieldSize(l200) = tableFields(l200).Size
        Next l200
        ' Output has the grid's exact shape, including the unused row 0 and column 0, so
        ' Array.Copy can copy the two-dimensional array element by element in storage order.
        ReDim Out_MatrixRecord(UBound(cellData, 1), UBound(cellData, 2))
        Array.Copy(cellData, Out_MatrixRecord, cellData.Length)
        ELVENODtbTableGetRecordMatrix = True
    End Function
    ''' <summary>
    ''' Aggiorna tutti i record della tabella attiva
    ''' </summary>
    ''' <param name="In_ArrayFieldName">Matrice nomi dei campi</param>
    ''' <param name="In_ArrayFieldType">Matrice del tipo dei campi</param>
    ''' <param name="In_ArrayFieldSize">Matrice della dimensione dei campi</param>
    ''' <param name="In_MatrixRecord">Matrice dei dati da inserire</param>
    ''' <param name="Out_error">Numero di errore</param>
    ''' <returns>Result comando</returns>
    Function ELVENODtbTableSetRecordMatrix(ByRef In_ArrayFieldName() As String, ByRef In_ArrayFieldType() As Integer, ByRef In_ArrayFieldSize() As Integer, ByRef In_MatrixRecord(,) As String, Optional ByRef Out_error As Integer = 0) As Boolean
        Dim l200 As Integer
        ELVENODtbTableSetRecordMatrix = False
        If Not isLoaded Then

            Out_error = 100
            Exit Function

        ElseIf ELVENOCurrentTableIndex = 0 Then
            Out_error = 20
            Exit Function
        End If
        ' The matrix must have at least one field column besides column 0.
        If UBound(In_MatrixRecord, 1) < 1 Then
            Out_error = 31
            Exit Function
        End If
        ' The field list is replaced by the three input arrays, all read from index 1 to
        ' UBound(In_ArrayFieldName).
        ELVENODtbTableFieldsCount = UBound(In_ArrayFieldName)
        ReDim tableFields(ELVENODtbTableFieldsCount)
        For l200 = 1 To ELVENODtbTableFieldsCount
            tableFields(l200).Name = In_ArrayFieldName(l200)
            tableFields(l200).FieldType = In_ArrayFieldType(l200)
            tableFields(l200).Size = In_ArrayFieldSize(l200)
        Next l200
        ' Record count is the second upper bound of the matrix, so row 0 is not counted.
        ELVENODtbTableRecordsCount = UBound(In_MatrixRecord, 2)
        ReDim cellData(UBound(In_MatrixRecord, 1), UBound(In_MatrixRecord, 2))
        Array.Copy(In_MatrixRecord, cellData, In_MatrixRecord.Length)
        TableHasChanged = True
        ' The replaced table is serialized into dataBuffer at once, moving the spans of later
        ' tables by the change in length.
        StoreActiveTable()
        DtbHasChanged = True
        ELVENODtbTableSetRecordMatrix = True
    End Function
    ''' <summary>
    ''' Maps the Out_error codes set by this class to Italian messages; codes without a case, such
    ''' as 19, 31 or 100, get the generic text, with Str adding a leading space, e.g. "Errore
    ''' imprevisto: 100".
    ''' </summary>
    Private Function ErrorDescription(ByVal o As Integer) As String
        Select Case o
            Case 1
                ErrorDescription = "Campo ID non trovato"
            Case 2
                ErrorDescription = "Campo Valore non trovato"

            Case 10
                ErrorDescription = "Indice Record non valido"

            Case 11
                ErrorDescription = "Indice Record oltre dimensioni tabella"

            Case 7
                ErrorDescription = "Valore non trovato"

            Case 20
                ErrorDescription = "Nessuna tabella selezionata"

            Case 21
                ErrorDescription = "Nessun record"

            Case Else
                ErrorDescription = ("Errore imprevisto:" & Str(o))

        End Select
    End Function
    ''' <summary>
    ''' Sposta il puntatore dei record della tabella attiva sul primo valore
    ''' </summary>
    Sub ELVENODtbTableRecordsMoveFirst()

        ' No record count check: on an empty table the pointer still points at record 1.
        recordPointer = 1
        ELVENODtbTableRecordsEof = False
        ELVENODtbTableRecordsBof = False

    End Sub
    ''' <summary>
    ''' Sposta il puntatore dei record della tabella attiva sul record precedente
    ''' </summary>
    Sub ELVENODtbTableRecordsMovePrevious()

        ' Stops at 0, one before the first record, where Bof becomes True.
        If recordPointer > 0 Then
            recordPointer = recordPointer - 1
        End If
        If recordPointer = 0 Then
            ELVENODtbTableRecordsBof = True
        Else
            ELVENODtbTableRecordsBof = False
        End If
    End Sub
    ''' <summary>
    ''' sposta il puntatore dei record  sull'ultimo valore
    ''' </summary>
    Sub ELVENODtbTableRecordsMoveLast()

        ' Eof becomes True here at once, unlike MoveNext, which sets it only after stepping past
        ' the last record.
        recordPointer = ELVENODtbTableRecordsCount
        ELVENODtbTableRecordsEof = True
        ELVENODtbTableRecordsBof = False

    End Sub
    ''' <summary>
    ''' sposta il puntatore dei record della tabella attiva sul successivo
    ''' </summary>
    Sub ELVENODtbTableRecordsMoveNext()
        ELVENODtbTableRecordsBof = False
        ' With three records, MoveNext from 3 sets the pointer to -1 and Eof to True; a later
        ' MoveNext leaves it there, since -1 is below the count.
        If recordPointer < ELVENODtbTableRecordsCount Then
            recordPointer = recordPointer + 1
            ELVENODtbTableRecordsEof = False

        Else
            recordPointer = -1
            ELVENODtbTableRecordsEof = True

        End If
    End Sub
    ''' <summary>
    ''' Cerca il primo riferimento di uno specifico valore di un campo all'interno dati tabella
    ''' </summary>
    ''' <param name="In_IDFieldName">Nome campo</param>
    ''' <param name="In_CellValue">Valore di riferimento</param>
    ''' <param name="Out_error">Numero errore</param>
    ''' <returns>Result comando</returns>
    Function ELVENODtbTableRecordsFindFirst(ByRef In_IDFieldName As String, ByRef In_CellValue As String, Optional ByRef Out_error As Integer = 0) As Boolean
        Dim crproc As Integer, RPOINTER_PROC As Integer, RFINALE_proc As Integer, COLFIDnumber As Integer

        ELVENODtbTableRecordsNoMatch = True

        ELVENODtbTableRecordsFindFirst = False
        If Not isLoaded Then
            Out_error = 100
            Exit Function
        End If

        ' Column lookup is exact and case-sensitive; the first matching name wins.
        crproc = UBound(cellData, 1)
        For RPOINTER_PROC = 1 To crproc
            If tableFields(RPOINTER_PROC).Name = In_IDFieldName Then
                COLFIDnumber = RPOINTER_PROC
                Exit For
            End If
        Next RPOINTER_PROC
        If COLFIDnumber = 0 Then

            Out_error = 1

        Else
            ELVENODtbTableRecordsBof = False
            ELVENODtbTableRecordsEof = False

            RFINALE_proc = UBound(cellData, 2)

            ' Scans from record 1 and compares each cell with the trimmed search value; the cells
            ' themselves are not trimmed.
            For recordPointer = 1 To RFINALE_proc
                If cellData(COLFIDnumber, recordPointer) = Trim(In_CellValue) Then
                    ELVENODtbTableRecordsNoMatch = False
                    ELVENODtbTableRecordsFindFirst = True
                    Exit Function
                End If
            Next recordPointer
            ' No match: pointer -1 and Eof, as after MoveNext past the end.
            recordPointer = -1
            ELVENODtbTableRecordsEof = True
            Out_error = 7
            Exit Function

        End If
    End Function
    ''' <summary>
    ''' Cerca il riferimento specifico successivo ad uno già ottenuto nell'ambito dati tabella
    ''' </summary>
    ''' <param name="In_IDFieldName">Nome colonna</param>
    ''' <param name="In_CellValue">Valore da cercare</param>
    ''' <param name="Out_error">Numero errore</param>
    ''' <returns>Result comando</returns>
    Function ELVENODtbTableRecordsFindNext(ByRef In_IDFieldName As String, ByRef In_CellValue As String, Optional ByRef Out_error As Integer = 0) As Boolean
        Dim crproc As Integer, RPOINTER_PROC As Integer, RFINALE_proc As Integer, COLFIDnumber As Integer

        ELVENODtbTableRecordsNoMatch = True

        ELVENODtbTableRecordsFindNext = False
        If Not isLoaded Then
            Out_error = 100
            Exit Function
        End If

        crproc = UBound(cellData, 1)
        For RPOINTER_PROC = 1 To crproc
            If tableFields(RPOINTER_PROC).Name = In_IDFieldName Then
                COLFIDnumber = RPOINTER_PROC
                Exit For
            End If
        Next RPOINTER_PROC
        If COLFIDnumber = 0 Then

            Out_error = 1
            Exit Function
        End If
        ELVENODtbTableRecordsEof = False
        ELVENODtbTableRecordsBof = False
        RFINALE_proc = UBound(cellData, 2)
        ' Starts after the current record, so a FindFirst followed by repeated FindNext calls
        ' visits each match once in record order.
        For recordPointer = recordPointer + 1 To RFINALE_proc
            If cellData(COLFIDnumber, recordPointer) = Trim(In_CellValue) Then
                ELVENODtbTableRecordsNoMatch = False

                ELVENODtbTableRecordsFindNext = True
                Exit Function
            End If
        Next recordPointer
        recordPointer = -1
        ELVENODtbTableRecordsEof = True

        Out_error = 7
    End Function
    ''' <summary>
    ''' Raw access to the record pointer with no range check; ELVENODtbTableSortRecords uses it to
    ''' walk the records.
    ''' </summary>
    Public Property ELVENODtbTableRecordsPointerOut() As Integer
        Get
            ELVENODtbTableRecordsPointerOut = recordPointer
        End Get
        Set(ByVal Value As Integer)
            recordPointer = Value
        End Set
    End Property
    ''' <summary>
    ''' Proprietà di accesso di scrittura valore nella cella corrispondente al nome di un determinato campo
    ''' </summary>
    ''' <param name="In_IDFieldName">Nome campo da trattare</param>
    ''' <value>Nuovo valore del campo</value>
    ''' <returns>Valore attuale contenuto nel campo</returns>
    Default Public Property ELVENODtbTableRecordSet(ByVal In_IDFieldName As String) As String
        Get
            ' Returns an empty string whenever the database is not loaded, the pointer is -1 or
            ' beyond the last row, or the field is unknown.
            Dim risper As String
            ELVENODtbTableRecordSet = ""

            If isLoaded Then
                If recordPointer >= 0 Then
                    If recordPointer <= UBound(cellData, 2) Then
                        Dim pj As Integer, iROWNum As Integer, trovato As Integer


                        pj = UBound(cellData, 1)
                        For iROWNum = 1 To pj
                            ' Field names are matched case-insensitively here, unlike the setter
                            ' below.
                            If StrConv(tableFields(iROWNum).Name, VbStrConv.Uppercase, 0) = StrConv(In_IDFieldName, VbStrConv.Uppercase, 0) Then
                                trovato = iROWNum
                                Exit For
                            End If
                        Next iROWNum
                        If trovato <> 0 Then
                            risper = cellData(trovato, recordPointer)
                            ' An empty cell reads as a default by FieldType: 1 gives "false", 2,
                            ' 3, 4 and 7 give "0", and all other types an empty string.
                            If risper Is Nothing Then
                                Select Case tableFields(trovato).FieldType

                                    Case 1
                                        risper = "false"

                                    Case 2, 3, 4, 7
                                        risper = "0"

                                    Case 10
                                        risper = ""

                                    Case Else
                                        risper = ""
                                End Select
                            End If

                            ELVENODtbTableRecordSet = risper
                        End If
                    End If
                End If

            Else
                Exit Property
            End If
        End Get
        Set(ByVal Value As String)
            ' Writes only to cellData; the text reaches dataBuffer when StoreActiveTable runs on a
            ' table switch or on save.
            If isLoaded Then
                If recordPointer >= 0 Then
                    Dim pj As Integer, iROWNum As Integer, trovato As Integer

                    pj = UBound(cellData, 1)
                    For iROWNum = 1 To pj
                        ' The setter matches field names exactly, so a name that the getter
                        ' accepts in another letter case is ignored here.
                        If tableFields(iROWNum).Name = In_IDFieldName Then
                            trovato = iROWNum
                            Exit For
                        End If
                    Next iROWNum
                    If trovato <> 0 Then
                        ' A | inside the value would split the record when it is serialized, so it
                        ' is replaced before storing.
                        Value = CleanFieldValue(Value)
                        cellData(trovato, recordPointer) = Value
                        DtbHasChanged = True
                        TableHasChanged = True
                    End If
                End If
            Else
                Exit Property
            End If
        End Set
    End Property
    ''' <summary>
    ''' Proprietà di accesso di lettura valore nella cella corrispondente all'indice di un determinato campo
    ''' </summary>
    ''' <param name="In_IDFieldIndex">Indice campo da trattare</param>
    ''' <value>Nuovo valore del campo</value>
    ''' <returns>Valore attuale contenuto nel campo</returns>
    Public Property ELVENODtbTableRecordSetByIndex(ByVal In_IDFieldIndex As Integer) As String
        Get
            ' Index 0 is the unused column and always reads as an empty string.
            ELVENODtbTableRecordSetByIndex = ""

            If isLoaded Then
                If recordPointer >= 0 Then
                    Select Case In_IDFieldIndex
                        Case 0
                            ELVENODtbTableRecordSetByIndex = ""
                        Case Else
                            ELVENODtbTableRecordSetByIndex = cellData(In_IDFieldIndex, recordPointer)
                    End Select
                End If
            Else
                Exit Property
            End If
        End Get
        Set(ByVal Value As String)
            If isLoaded Then
                If recordPointer >= 0 Then
                    If In_IDFieldIndex <> 0 Then
                        ' Writes the value unchanged, without passing it through CleanFieldValue.
                        cellData(In_IDFieldIndex, recordPointer) = Value
                        DtbHasChanged = True
                        TableHasChanged = True
                    End If
                End If
            Else
                Exit Property
            End If
        End Set
    End Property
    ''' <summary>
    ''' Replaces every | with _ because | separates values on RE| lines; Nothing becomes an empty
    ''' string.
    ''' </summary>
    Private Function CleanFieldValue(ByVal o As String) As String

        If o IsNot Nothing Then
            CleanFieldValue = o.Replace("|", "_")
        Else : CleanFieldValue = ""
        End If

    End Function
    ''' <summary>
    ''' Legge l'indice relativo alla tabella specificata nell'ambito della tabella di definizioni
    ''' </summary>
    ''' <param name="In_IDTableName">Nome della tabella da cercare</param>
    ''' <param name="Out_error">Numero di errore</param>
    ''' <returns>indice tabella</returns>
    Public Function ELVENODtbTableIndexByName(ByVal In_IDTableName As String, Optional ByRef Out_error As Integer = 0) As Integer

        ' Error 100 when nothing is loaded; the result is then 0.
        If Not isLoaded Then
            Out_error = 100
            Exit Function
        End If

        Dim mindex, i As Integer

        ' Exact, case-sensitive search; 0 means no table has that name.
        mindex = ELVENODtbTablesCount
        For i = 1 To mindex
            If tables(i).Name = In_IDTableName Then
                ELVENODtbTableIndexByName = i
                Exit For
            End If
        Next i

    End Function
    ''' <summary>
    ''' Legge l'indice del campo all'interno dati tabella relativo al nome della tabella e all'interno della tabella di definizione
    ''' </summary>
    ''' <param name="In_IDFieldName">Nome del campo</param>
    ''' <param name="Out_error">Numero di errore</param>
    ''' <returns>Indice del campo</returns>
    Public Function ELVENODtbTableFieldIndexByName(ByVal In_IDFieldName As String, Optional ByRef Out_error As Integer = 0) As Integer
        Dim l300 As Integer, q As Integer, trovato As Integer

        If Not isLoaded Then
            Out_error = 100
            Exit Function
        End If

        ' Searches the active table's columns; 0 means not found.
        q = UBound(cellData, 1)
        For l300 = 1 To q
            If tableFields(l300).Name = In_IDFieldName Then
                trovato = l300
                Exit For
            End If
        Next l300
        ELVENODtbTableFieldIndexByName = trovato
    End Function
    ''' <summary>
    ''' Restituisce il nome del campo relativo all'indice passato 
    ''' </summary>
    ''' <param name="Indice">indice del campo all'interno della tabella dei campi del record</param>
    ''' <returns>Nome del campo</returns>
    Function ELVENODtbTableFieldName(ByVal Indice As Integer) As String

        ' Only the upper bound is checked; index 0 returns the empty name of the unused slot.
        If Indice <= UBound(tableFields) Then
            ELVENODtbTableFieldName = tableFields(Indice).Name
        Else
            ELVENODtbTableFieldName = ""
        End If

    End Function
    ''' <summary>
    ''' Ristituisce/modifica il tipo del campo indicato
    ''' </summary>
    ''' <param name="Indice">Indice campo </param>
    ''' <value> tipo del campo</value>
    ''' <returns>tipo del campo</returns>
    Public Property ELVENODtbTableFieldType(ByVal Indice As Integer) As Integer
        Get
            ELVENODtbTableFieldType = 0

            ' Out-of-range indexes read as 0, and writes to them are ignored.
            If Indice <= UBound(tableFields) Then
                ELVENODtbTableFieldType = tableFields(Indice).FieldType
            End If
        End Get
        Set(ByVal Value As Integer)
            If Indice <= UBound(tableFields) Then
                tableFields(Indice).FieldType = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Restituisce/modifica le dimensioni allocate per un determinato campo
    ''' </summary>
    ''' <param name="Indice">indice del campo all'interno della tabella dei campi del record</param>
    ''' <value>Nuova dimensione</value>
    ''' <returns>Dimensione allocata</returns>
    Public Property ELVENODtbTableFieldSize(ByVal Indice As Integer) As Integer
        Get
            ' Same bounds rule as ELVENODtbTableFieldType.
            If Indice <= UBound(tableFields) Then
                ELVENODtbTableFieldSize = tableFields(Indice).Size
            Else
                ELVENODtbTableFieldSize = 0
            End If
        End Get
        Set(ByVal Value As Integer)
            If Indice <= UBound(tableFields) Then
                tableFields(Indice).Size = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Torna l'indice della tabella il cui nome è quello passato, senza distinzione tra maiuscole e minuscole
    ''' </summary>
    ''' <param name="Name">Nome della tabella che deve essere verificata</param>
    ''' <param name="EIndex">Indice della tabella in caso di esistenza</param>
    ''' <returns> Result verifica esistenza tabella</returns>
    Public Function ELVENODtbTableExists(ByVal Name As String, Optional ByRef EIndex As Integer = 0) As Boolean
        Dim i As Integer
        ELVENODtbTableExists = False

        ' Compares trimmed, upper-cased names; the loop has no early exit, so with duplicate names
        ' EIndex ends on the last match.
        For i = 1 To ELVENODtbTablesCount
            If Trim(StrConv(tables(i).Name, VbStrConv.Uppercase, 0)) = Trim(StrConv(Name, VbStrConv.Uppercase, 0)) Then
                ELVENODtbTableExists = True
                EIndex = i
            End If
        Next i
    End Function
    ''' <summary>
    ''' Verifica l'esistenza di un campo nell'ambito della tabella attiva, senza distinzione tra maiuscole e minuscole
    ''' </summary>
    ''' <param name="Name">Nome del campo</param>
    ''' <param name="EIndex">Indice del campo</param>
    ''' <returns>Result verifica esistenza campo</returns>
    Function ELVENODtbTableFieldExists(ByVal Name As String, Optional ByRef EIndex As Integer = 0) As Boolean
        Dim i As Integer
        ELVENODtbTableFieldExists = False
        ' Same comparison as ELVENODtbTableExists, but stops at the first match, limited to the
        ' active table's fields.
        For i = 1 To ELVENODtbTableFieldsCount
            If Trim(StrConv(tableFields(i).Name, VbStrConv.Uppercase, 0)) = Trim(StrConv(Name, VbStrConv.Uppercase, 0)) Then
                ELVENODtbTableFieldExists = True
                EIndex = i
                Exit For
            End If
        Next i
    End Function
    ''' <summary>
    ''' Rebuilds tables() from the index text: each CR ends a line, LF bytes are skipped, and every
    ''' TM|name|start|datastart|end line adds one table whose three positions are reduced by o, the
    ''' number of bytes trimmed from the front of the data. For example TM|TabCan|0|206|228 with o =
    ''' 0 gives StartPos 0, DataStartPos 206 and EndPos 228. Bytes are turned into characters one by
    ''' one with Chr.
    ''' </summary>
    Private Sub ParseTableIndex(ByVal o As Integer)
        'Estrae l'indice e riferimenti alle tabelle partendo dalla tabella degli indici
        Dim TabelleAscii2_FileTabelle_p0 As String
        Dim TabelleAscii2_FileTabelle_p2 As Integer
        Dim campi() As String, indice As String
        TabelleAscii2_FileTabelle_p0 = ""
        ELVENODtbTablesCount = 0
        For TabelleAscii2_FileTabelle_p2 = 0 To UBound(indexBuffer)
            Select Case indexBuffer(TabelleAscii2_FileTabelle_p2)
                Case 10
                Case 13
                    indice = Left(TabelleAscii2_FileTabelle_p0, 3)
                    If Len(TabelleAscii2_FileTabelle_p0) > 3 Then
                        TabelleAscii2_FileTabelle_p0 = Right(TabelleAscii2_FileTabelle_p0, Len(TabelleAscii2_FileTabelle_p0) - 3)
                    Else
                        TabelleAscii2_FileTabelle_p0 = ""
                    End If

                    Select Case indice
                        Case "TM|"
                            ' The leading | restores an empty element 0, so name and positions
                            ' land in elements 1 to 4.
                            TabelleAscii2_FileTabelle_p0 = "|" & TabelleAscii2_FileTabelle_p0
                            campi = Split(TabelleAscii2_FileTabelle_p0, "|", , vbTextCompare)
                            ELVENODtbTablesCount = ELVENODtbTablesCount + 1
                            ReDim Preserve tables(ELVENODtbTablesCount)
                            tables(ELVENODtbTablesCount).Name = Trim(campi(1))
                            tables(ELVENODtbTablesCount).StartPos = CInt(Val(campi(2))) - o 'Posizione inizio dichiarazione
                            tables(ELVENODtbTablesCount).DataStartPos = CInt(Val(campi(3))) - o 'Posizione inizio corpo dati tabella
                            tables(ELVENODtbTablesCount).EndPos = CInt(Val(campi(4))) - o 'Posizione fine tabella
                    End Select
                    TabelleAscii2_FileTabelle_p0 = ""
                Case Else
                    TabelleAscii2_FileTabelle_p0 = TabelleAscii2_FileTabelle_p0 & Chr(indexBuffer(TabelleAscii2_FileTabelle_p2))
            End Select
        Next TabelleAscii2_FileTabelle_p2
    End Sub
    ''' <summary>
    ''' Finds the table spans by scanning dataBuffer line by line, for data whose index is missing
    ''' or stale. Each TN| line other than the terminator opens a table starting at its T and closes
    ''' the previous table on the byte before it; the first RE| line of a table sets DataStartPos.
    ''' The last table ends just before the six-byte TN|-&gt;! marker.
    ''' </summary>
    Private Sub ScanTableData()
        Dim TableHeader2_FileTableHeader_p0 As String
        Dim PunBUFF As Integer, TableHeader2_FileTableHeader_p6 As String
        Dim TableHeader2_FileTableHeader_p3 As Integer
        TableHeader2_FileTableHeader_p0 = ""
        PunBUFF = 0
        ELVENODtbTablesCount = 0
        For TableHeader2_FileTableHeader_p3 = 0 To UBound(dataBuffer)
            Select Case dataBuffer(TableHeader2_FileTableHeader_p3)
                Case 10
                Case 13
                    TableHeader2_FileTableHeader_p6 = Left(TableHeader2_FileTableHeader_p0, 3)
                    If Len(TableHeader2_FileTableHeader_p0) > 3 Then
                        TableHeader2_FileTableHeader_p0 = Right(TableHeader2_FileTableHeader_p0, Len(TableHeader2_FileTableHeader_p0) - 3)
                    Else
                        TableHeader2_FileTableHeader_p0 = ""
                    End If
                    Select Case TableHeader2_FileTableHeader_p6
                        Case "TN|"
                            If TableHeader2_FileTableHeader_p0 <> "->!" Then
                                ELVENODtbTablesCount = ELVENODtbTablesCount + 1
                                ReDim Preserve tables(ELVENODtbTablesCount)
                                tables(ELVENODtbTablesCount).Name = TableHeader2_FileTableHeader_p0
                                ' The CR index minus the line length gives the line's first byte:
                                ' "TN|TabCan" at bytes 0 to 8 has its CR at 9, and 9 minus 9 gives
                                ' StartPos 0.
                                tables(ELVENODtbTablesCount).StartPos = TableHeader2_FileTableHeader_p3 - PunBUFF - Len(TableHeader2_FileTableHeader_p6 & TableHeader2_FileTableHeader_p0)
                                tables(ELVENODtbTablesCount).DataStartPos = 0
                                'tabella senza dati
                                If ELVENODtbTablesCount > 1 Then
                                    ' The previous table ends on the byte before this TN|, which
                                    ' is the LF of its last line.
                                    tables(ELVENODtbTablesCount - 1).EndPos = TableHeader2_FileTableHeader_p3 - PunBUFF - Len(TableHeader2_FileTableHeader_p6 & TableHeader2_FileTableHeader_p0) - 1
                                End If
                            End If

                        Case "RE|"

                            ' Only the first RE| line of a table sets DataStartPos, using the same
                            ' line-start formula as the TN| case.
                            If tables(ELVENODtbTablesCount).DataStartPos = 0 Then tables(ELVENODtbTablesCount).DataStartPos = TableHeader2_FileTableHeader_p3 - PunBUFF - Len(TableHeader2_FileTableHeader_p6 & TableHeader2_FileTableHeader_p0)
                    End Select
                    TableHeader2_FileTableHeader_p0 = ""
                Case Else
                    TableHeader2_FileTableHeader_p0 = TableHeader2_FileTableHeader_p0 & Chr(dataBuffer(TableHeader2_FileTableHeader_p3))
            End Select
        Next TableHeader2_FileTableHeader_p3
        ReDim Preserve tables(ELVENODtbTablesCount)
        ' UBound minus 6 is the byte just before the marker, so with 235 data bytes the last table
        ' ends at 228.
        tables(ELVENODtbTablesCount).EndPos = UBound(dataBuffer) - 6
    End Sub
    ''' <summary>
    ''' Legge il nome della tabella all'interno della tabella di definizione
    ''' </summary>
    ''' <param name="Indice">Indice della tabella all'interno della tabella di definizione</param>
    ''' <returns>Nome della tabella letta</returns>
    Function ELVENODtbTableName(ByVal Indice As Integer) As String
        ' Index 0 returns the empty name of the unused slot.
        If Indice <= UBound(tables) Then
            ELVENODtbTableName = tables(Indice).Name
        Else
            ELVENODtbTableName = ""
        End If
    End Function
    ''' <summary>
    ''' Rinomina una determinata tabella all'interno della tabella di definizione
    ''' </summary>
    ''' <param name="Tableindex">Indice della tabella da rinominare</param>
    ''' <param name="NewName">Nuovo nome tabella</param>
    ''' <returns>Result comando</returns>
    Function ELVENODtbRenameTable(ByVal Tableindex As Integer, ByVal NewName As String) As Boolean
        ELVENODtbRenameTable = False
        ' Only the active table can be renamed; otherwise nothing changes and False is returned.
        If ELVENOCurrentTableIndex <> Tableindex Then Exit Function
        ' The new name reaches dataBuffer through the TN| line that StoreActiveTable writes.
        tables(Tableindex).Name = NewName
        TableHasChanged = True
        StoreActiveTable()
        DtbHasChanged = True


        ELVENODtbRenameTable = True
    End Function
    ''' <summary>
    ''' Rinomina un campo della tabella attiva
    ''' </summary>
    ''' <param name="Fieldindex">Indice del campo da rinominare</param>
    ''' <param name="NewName">Nuovo nome campo</param>
    Sub ELVENODtbRenameField(ByVal Fieldindex As Integer, ByVal NewName As String)

        ' Acts on the active table only and reserializes it at once.
        tableFields(Fieldindex).Name = NewName
        TableHasChanged = True
        StoreActiveTable()
        DtbHasChanged = True

    End Sub
    ''' <summary>
    ''' Ridimensiona la dimensione massima allocata per i dati di uno specifico campo
    ''' </summary>
    ''' <param name="Fieldindex">Indice del campo all'interno del record</param>
    ''' <param name="newSize">Dimensione richiesta</param>
    Sub ELVENODtbResizeField(ByVal Fieldindex As Integer, ByVal newSize As Integer)

        ' Changes the size declared on the FS line; cell values are not trimmed or checked.
        tableFields(Fieldindex).Size = newSize
        TableHasChanged = True
        StoreActiveTable()
        DtbHasChanged = True

    End Sub
    ''' <summary>
    ''' Aggiunge record alla tabella attiva 
    ''' </summary>
    ''' <param name="NumberOfRecords">Numero di record da aggiungere</param>
    ''' <returns>Nuovo numero di record</returns>
    Function ELVENODtbTableAddRecord(Optional ByVal NumberOfRecords As Integer = 0) As Integer
        ' Flushes pending edits first so the splice below starts from current data.
        Call StoreActiveTable()

        Dim a As Integer, check_inizio As Integer, b1 As Integer, tmparr(,) As String
        Dim newrecord As Integer
        check_inizio = ELVENODtbTableRecordsCount
        newrecord = NumberOfRecords
        If newrecord = 0 Then newrecord = 1
        ' Builds a grid with room for the new rows, then copies the existing records into it.
        ReDim tmparr(ELVENODtbTableFieldsCount, check_inizio + newrecord)
        For a = 1 To check_inizio
            For b1 = 1 To ELVENODtbTableFieldsCount
                tmparr(b1, a) = cellData(b1, a)
            Next b1
        Next a
        ELVENODtbTableRecordsCount = check_inizio + newrecord
        ' New cells hold "" for text fields and "0" for all others; NumberOfRecords 0 is treated
        ' as 1, so with three records the call returns 4.
        For a = check_inizio + 1 To check_inizio + newrecord
            For b1 = 1 To ELVENODtbTableFieldsCount
                Select Case tableFields(b1).FieldType
                    Case 10
                        tmparr(b1, a) = ""
                    Case Else
                        tmparr(b1, a) = "0"
                End Select
            Next b1
        Next a
        ReDim cellData(ELVENODtbTableFieldsCount, ELVENODtbTableRecordsCount)
        ReDim cellData(UBound(tmparr, 1), UBound(tmparr, 2))
        ' Both grids now have the same shape, so Array.Copy moves every cell to the same position.
        Array.Copy(tmparr, cellData, tmparr.Length)
        TableHasChanged = True
        Call StoreActiveTable()
        DtbHasChanged = True
        ' Leaves the pointer on the last added record.
        recordPointer = ELVENODtbTableRecordsCount
        ELVENODtbTableAddRecord = ELVENODtbTableRecordsCount
    End Function
    ''' <summary>
    ''' Aggiunge un campo al record per la tabella di dati attiva
    ''' </summary>
    ''' <param name="Nome">Nome del campo da aggiungere</param>
    ''' <param name="tipo">Tipo del campo da aggiungere</param>
    ''' <param name="DimensioneIN">Dimensione del campo nel caso in cui questo sia di tipo stringa </param>
    Sub ELVENODtbTableAddField(ByVal Nome As String, ByVal tipo As Integer, Optional ByVal DimensioneIN As Integer = 0)
        ' Flushes pending edits before the field list changes.
        Call StoreActiveTable()
        Dim DIMENSIONE As Integer, tmparr(,) As String, x As Integer, y As Integer
        Dim cval As String
        ELVENODtbTableFieldsCount = ELVENODtbTableFieldsCount + 1
        ReDim Preserve tableFields(UBound(tableFields) + 1)
        cval = "0"
        ' Storage size by type: 1 and 2 take 1, 3 takes 2, 4 takes 4, 7 takes 8, 8 takes 20, and
        ' 10 takes DimensioneIN; any other code is stored as type 4 with size 4.
        Select Case tipo
            Case 1
                DIMENSIONE = 1
            Case 2
                DIMENSIONE = 1
            Case 3
                DIMENSIONE = 2
            Case 4
                DIMENSIONE = 4
            Case 7
                DIMENSIONE = 8
            Case 8
                DIMENSIONE = 20
            Case 10
                DIMENSIONE = DimensioneIN
                cval = ""
            Case Else
                tipo = 4
                DIMENSIONE = 4
        End Select
        tableFields(ELVENODtbTableFieldsCount).Name = Nome
        tableFields(ELVENODtbTableFieldsCount).Size = DIMENSIONE
        tableFields(ELVENODtbTableFieldsCount).FieldType = tipo
        ReDim tmparr(ELVENODtbTableFieldsCount, UBound(cellData, 2))

        For x = 1 To UBound(cellData, 2)
            For y = 1 To ELVENODtbTableFieldsCount - 1
                tmparr(y, x) = cellData(y, x)
            Next y
            ' Existing records get "0" in the new column, or "" when the new field is text.
            tmparr(ELVENODtbTableFieldsCount, x) = cval
        Next x
        ReDim cellData(ELVENODtbTableFieldsCount, UBound(tmparr, 2))
        ReDim cellData(UBound(tmparr, 1), UBound(tmparr, 2))

        Array.Copy(tmparr, cellData, tmparr.Length)
        TableHasChanged = True
        Call StoreActiveTable()
        DtbHasChanged = True
    End Sub
    ''' <summary>
    ''' Rimuove un record dal procedimento in corso
    ''' </summary>
    ''' <param name="RecordIndex">indice del record (o del primo record) da rimuovere</param>
    ''' <param name="Quantity">quantita di record da rimuovere per intervallo</param>
    Sub ELVENODtbTableRemoveRecord(ByVal RecordIndex As Integer, Optional ByVal Quantity As Integer = 0)
        Dim y As Integer, tmparr(,) As String, x As Integer
        Call StoreActiveTable()
        ' Quantity 0 means one record; the range runs from RecordIndex to RecordIndex + Quantity -
        ' 1.
        If Quantity = 0 Then Quantity = 1
        ReDim tmparr(ELVENODtbTableFieldsCount, ELVENODtbTableRecordsCount)
        Array.Copy(cellData, tmparr, cellData.Length)
        Dim c As Integer = 0
        ' Shifts later records down over the removed range: with five records, removing index 2
        ' with quantity 2 moves records 4 and 5 to positions 2 and 3, leaving three records.
        For x = RecordIndex + Quantity To ELVENODtbTableRecordsCount
            c = c + 1
            For y = 1 To ELVENODtbTableFieldsCount
                tmparr(y, RecordIndex + c - 1) = cellData(y, x)
            Next y
        Next x
        ELVENODtbTableRecordsCount = ELVENODtbTableRecordsCount - Quantity
        ' ReDim Preserve can shrink only the last dimension, which is the record dimension here,
        ' so the trailing rows are dropped.
        ReDim Preserve tmparr(ELVENODtbTableFieldsCount, ELVENODtbTableRecordsCount)
        ReDim cellData(ELVENODtbTableFieldsCount, ELVENODtbTableRecordsCount)
        Array.Copy(tmparr, cellData, tmparr.Length)
        TableHasChanged = True
        Call StoreActiveTable()
        DtbHasChanged = True
    End Sub
    ''' <summary>
    ''' Rimuove un campo dal record del procedimento in corso
    ''' </summary>
    ''' <param name="Fieldindex">Indice del campo da cancellare</param>
    Sub ELVENODtbTableRemoveField(ByVal Fieldindex As Integer)
        Dim y As Integer, tmparr(,) As String, x As Integer, z1 As Integer, z2 As Integer
        Call StoreActiveTable()
        ' The new grid has one column fewer; the remaining columns keep their order.
        ReDim tmparr(ELVENODtbTableFieldsCount - 1, UBound(cellData, 2))
        For x = 1 To UBound(cellData, 2)
            z1 = 0
            For y = 1 To ELVENODtbTableFieldsCount
                If y <> Fieldindex Then
                    z1 = z1 + 1
                    tmparr(z1, x) = cellData(y, x)
                End If
            Next y
        Next x
        ReDim cellData(ELVENODtbTableFieldsCount - 1, UBound(tmparr, 2))
        Array.Copy(tmparr, cellData, tmparr.Length)
        z2 = 0
        ' Compacts tableFields in the same order as the grid columns before the last slot is cut
        ' off.
        For y = 1 To ELVENODtbTableFieldsCount
            If y <> Fieldindex Then
                z2 = z2 + 1
                tableFields(z2) = tableFields(y)
            End If
        Next y
        ELVENODtbTableFieldsCount = ELVENODtbTableFieldsCount - 1
        ReDim Preserve tableFields(ELVENODtbTableFieldsCount)
        TableHasChanged = True
        Call StoreActiveTable()
        DtbHasChanged = True
    End Sub
    ''' <summary>
    ''' Aggiunge una tabella (vuota) e la rende attiva
    ''' </summary>
    ''' <param name="Nome">Nuovo nome</param>
    ''' <returns>Result comando</returns>
    Function ELVENODtbAddTable(ByVal Nome As String) As Integer
        ' Any pending edit of the current table is written before the new table takes over
        ' cellData.
        Call StoreActiveTable()
        Dim b1 As Integer, cnvlen As Integer
        ELVENODtbTablesCount = ELVENODtbTablesCount + 1
        ReDim Preserve tables(UBound(tables) + 1)
        ' cnvlen is the T of the closing marker; the buffer grows by one byte and the marker
        ' shifts right, so the new table gets a one-byte placeholder span at cnvlen that
        ' StoreActiveTable then replaces with its real text.
        cnvlen = UBound(dataBuffer) - 5
        ReDim Preserve dataBuffer(UBound(dataBuffer) + 1)
        For b1 = UBound(dataBuffer) To UBound(dataBuffer) - 5 Step -1
            dataBuffer(b1) = dataBuffer(b1 - 1)
        Next b1
        tables(ELVENODtbTablesCount).Name = Nome
        tables(ELVENODtbTablesCount).StartPos = cnvlen
        tables(ELVENODtbTablesCount).EndPos = cnvlen
        ELVENOCurrentTableIndex = ELVENODtbTablesCount
        ELVENOCurrentTableName = Nome
        ' A new table starts with one numeric field, Field1 (type 4, size 4), and one record
        ' holding "0".
        ELVENODtbTableFieldsCount = 1
        ReDim tableFields(ELVENODtbTableFieldsCount)
        tableFields(1).Name = "Field1"
        tableFields(1).FieldType = 4
        tableFields(1).Size = 4
        ELVENODtbTableRecordsCount = 1
        ReDim cellData(1, 1)
        cellData(1, 1) = 0
        TableHasChanged = True
        Call StoreActiveTable()
        ' Positions are recomputed from the text, so every span matches the buffer after the
        ' insertion.
        ScanTableData()
        ELVENODtbAddTable = ELVENODtbTablesCount
        DtbHasChanged = True
    End Function
    ''' <summary>
    ''' Rimuove una tabella dal database attivo
    ''' </summary>
    ''' <param name="Tableindex">indice della tabella da rimuovere</param>
    Sub ELVENODtbRemoveTable(ByVal Tableindex As Integer)
        Dim tbstart As Integer, d As Integer
        ' Index 0 is the unused slot and is ignored.
        If Tableindex = 0 Then Exit Sub
        ' When another table is active its edits are flushed first so they survive the cut.
        If ELVENOCurrentTableIndex <> Tableindex Then Call StoreActiveTable()
        tbstart = tables(Tableindex).StartPos
        ' d is the number of bytes after the table: with data bytes 0 to 300 and a table spanning
        ' 100 to 199, d is 101 and the new buffer of 201 bytes holds 0 to 99 followed by 200 to
        ' 300.
        d = (UBound(dataBuffer) - tables(Tableindex).EndPos)
        ReDim workBuffer(tbstart + d - 1)
        If tables(Tableindex).StartPos > 0 Then
            Array.ConstrainedCopy(dataBuffer, 0, workBuffer, 0, tbstart)
        End If
        If tables(Tableindex).EndPos < UBound(dataBuffer) - 1 Then
            Array.ConstrainedCopy(dataBuffer, tables(Tableindex).EndPos + 1, workBuffer, tables(Tableindex).StartPos, d)
        End If
        ReDim dataBuffer(workBuffer.Length - 1)
        Array.Copy(workBuffer, dataBuffer, workBuffer.Length)
        ' Rescanning renumbers the remaining tables, so the active index below is moved down when
        ' it came after the removed table.
        ScanTableData()
        If ELVENOCurrentTableIndex = Tableindex Then
            ELVENOCurrentTableIndex = 0
            TableHasChanged = False
        ElseIf ELVENOCurrentTableIndex > Tableindex Then
            ELVENOCurrentTableIndex = ELVENOCurrentTableIndex - 1
        End If
        DtbHasChanged = True
    End Sub
    ''' <summary>
    ''' Scrive i dati della tabella attiva inseriti in memoria nei buffer di memorizzazione per futuro salvataggio
    ''' </summary>
    Private Sub StoreActiveTable()

        Dim k As Integer
        Dim startp As Integer, newL As Integer, prel As Integer
        Dim endp As Integer, newlenn As Integer

        ' Does nothing without an active table or pending change, so calling it often is cheap.
        If ELVENOCurrentTableIndex = 0 Then Exit Sub
        If Not TableHasChanged Then Exit Sub
        ' Works on a copy so the tail after the old span can still be read from dataBuffer after
        ' the new text is written.
        ReDim workBuffer(dataBuffer.Length - 1)
        Array.Copy(dataBuffer, workBuffer, dataBuffer.Length)
        startp = tables(ELVENOCurrentTableIndex).StartPos - 1
        prel = tables(ELVENOCurrentTableIndex).StartPos
        ' Writes the new table text starting at StartPos; on return startp holds the index of its
        ' last byte and endp the length of its declaration part.
        SerializeActiveTable(workBuffer, startp, endp)
        ' newL is the change in table length: a table at 0 to 228 whose new text is 240 bytes long
        ' ends at 239, so newL is 11 and the next table moves from 229 to 240.
        prel = prel + (tables(ELVENOCurrentTableIndex).EndPos - tables(ELVENOCurrentTableIndex).StartPos)
        newL = startp - prel
        startp = startp + 1
        prel = prel + 1
        newlenn = UBound(dataBuffer) - prel + 1
        ' Copies everything after the old span, including the closing marker, behind the new text
        ' if it fits in the resized buffer.
        If startp + newlenn - 1 <= UBound(workBuffer) Then
            Array.ConstrainedCopy(dataBuffer, prel, workBuffer, startp, newlenn)
        End If
        ' The data part starts right after the TN, FN, FT and FS lines, whose length was measured
        ' during serialization.
        tables(ELVENOCurrentTableIndex).DataStartPos = tables(ELVENOCurrentTableIndex).StartPos + endp
        tables(ELVENOCurrentTableIndex).EndPos = tables(ELVENOCurrentTableIndex).EndPos + newL
        ' Every later table shifts by the same amount, keeping all spans in step with the buffer.
        For k = ELVENOCurrentTableIndex + 1 To UBound(tables)
            tables(k).StartPos = tables(k).StartPos + newL
            tables(k).DataStartPos = tables(k).DataStartPos + newL
            tables(k).EndPos = tables(k).EndPos + newL
        Next k
        ReDim dataBuffer(workBuffer.Length - 1)
        Array.Copy(workBuffer, dataBuffer, workBuffer.Length)
        TableHasChanged = False
    End Sub
    ''' <summary>
    ''' Riprende i valori inseriti in memoria per tutte le tabelle e li ricompila nel buffer destinato al salvataggio su file
    ''' </summary>
    Private Sub RebuildAllTables()

        Dim i As Integer
        ' Reserializes every table in order, each forced to rewrite, then writes CR LF and TN|->!
        ' starting one byte before the last table's end, so the data closes with a fixed
        ' terminator whatever followed the last table in the input.
        Dim PosDTStart As Integer, CODArr() As Byte = fileEncoding.GetBytes(vbCrLf & "TN|->!")

        'Ricostruisco tutti i dati e tabelle

        For i = 1 To ELVENODtbTablesCount
            Dim idT As String = tables(i).Name
            ' ForceExecution is needed because this runs during loading, before isLoaded is set.
            ELVENODtbSetActiveTable(idT, 0, True)
            ELVENOCurrentTableIndex = i
            TableHasChanged = True
            Call StoreActiveTable()
        Next i
        ' Aggiorno la chiusura dei dati dopo l'ultima tabella

        PosDTStart = tables(ELVENODtbTablesCount).EndPos
        Array.ConstrainedCopy(CODArr, 0, dataBuffer, PosDTStart - 1, CODArr.Length)

    End Sub
    ''' <summary>
    ''' Salva il contenuto del database nel file definito nella sua proprietà FileName
    ''' </summary>
    Sub ELVENODtbSave()
        Dim iniflags As HeaderFlags, tmpl As String, buff1() As Byte, buff2() As Byte
        Dim nomefile As Integer, tipofile As Byte
        Dim diapush As Boolean, k As Integer
        ReDim buff2(-1)
        ReDim buff1(-1)
        Dim buff3() As Byte
        ' Nothing is written without a file name or without recorded changes.
        If databaseFileName = "" Then Exit Sub
        If Not DtbHasChanged Then Exit Sub

        ' Flags 4 to 6 are read before any other changes so they are written back unchanged.
        iniflags.Flag4 = ELVENODtbGetFlag(4)
        iniflags.Flag5 = ELVENODtbGetFlag(5)
        iniflags.Flag6 = ELVENODtbGetFlag(6)
        ' The active table's pending edits must be in dataBuffer before the index is built from
        ' the spans.
        If TableHasChanged Then Call StoreActiveTable()
        'ultimo aggiornamento tabella attiva
        ReDim buff3(UBound(dataBuffer))
        Dim DTResult As String
        Dim tmpx As Short
        Dim tm1 As String
        ' The extension picks the file type stored in flag 10; an unknown extension gives 0.
        Select Case UCase(GetExtension(databaseFileName))

            Case "DDB"
                tipofile = 2
            Case "PDB", "UDB"
                tipofile = 3
            Case "IDB"
                tipofile = 5
            Case "WDB", "CDB"
                tipofile = 4
            Case "SDB"
                tipofile = 1
        End Select
        ELVENODtbSetFlag(10, tipofile)
        ' Marks the saved file for UTF-8 decoding on the next load (flag 11 value 2).
        ELVENODtbSetFlag(11, 2)
        iniflags.LoggableType = 0

        ' For type 4 the first record's Loggable value is stored in flag 32; this and the checks
        ' below switch the active table and move the record pointer as a side effect.
        If ELVENODtbGetFlag(10) = 4 Then ' trattasi di database STIMP
            If ELVENODtbTableExists("WinCfgInfo") Then
                ELVENODtbSetActiveTable("WinCfgInfo")
                If ELVENODtbTableFieldExists("Loggable") Then
                    ELVENODtbTableRecordsMoveFirst()
                    iniflags.LoggableType = CByte(Math.Abs(CInt(ELVENODtbTableRecordSet("Loggable"))))
                End If
            End If
        End If

        ' For type 2 the header flags are derived from which tables and fields exist and from a
        ' few first-record values.
        If ELVENODtbGetFlag(10) = 2 Then ' trattasi di database Clip
            If ELVENODtbTableExists("TabCan") Then
                ELVENODtbSetActiveTable("TabCan")
                ELVENODtbTableRecordsMoveFirst()
                ' The first record of TabCan supplies SingleECU, and ProtocolVersion when that
                ' field exists.
                iniflags.SingleEcu = Math.Abs(CInt(ELVENODtbTableRecordSet("SingleECU"))) <> 0

                If ELVENODtbTableFieldExists("ProtocolVersion") Then
                    iniflags.ProtocolVersion = CByte(Math.Abs(CInt(ELVENODtbTableRecordSet("ProtocolVersion"))))
                Else
                    iniflags.ProtocolVersion = 0
                End If

            Else
                iniflags.ProtocolVersion = 0
            End If

            If ELVENODtbTableExists("TabCanMap") Then
                ELVENODtbSetActiveTable("TabCanMap")
                ' The record count of TabCanMap becomes EcusOnMapCount; a negative MapInsideFW is
                ' stored as 0.
                iniflags.EcusOnMapCount = ELVENODtbTableRecordsCount
                If ELVENODtbTableRecordsCount > 0 Then
                    ELVENODtbTableRecordsMoveFirst()
                    If ELVENODtbTableFieldExists("MapInsideFW") Then
                        tmpx = ELVENODtbTableRecordSet("MapInsideFW")
                    Else
                        tmpx = 0
                    End If
                    If tmpx < 0 Then tmpx = 0
                    iniflags.MapInsideFw = tmpx

                End If
            Else
                iniflags.MapInsideFw = 0
            End If

            ' FwOnMapCount comes from TabCanFW, or from PrgKernelHeader when TabCanFW is missing.
            If ELVENODtbTableExists("TabCanFW") Then
                ELVENODtbSetActiveTable("TabCanFW")
                iniflags.FwOnMapCount = ELVENODtbTableRecordsCount
            Else
                If ELVENODtbTableExists("PrgKernelHeader") Then
                    ELVENODtbSetActiveTable("PrgKernelHeader")
                    iniflags.FwOnMapCount = ELVENODtbTableRecordsCount
                Else
                    iniflags.FwOnMapCount = 0
                End If
            End If
            iniflags.HasPrgKernelHeader = ELVENODtbTableExists("PrgKernelHeader")

            If ELVENODtbTableExists("Channels") Then
                ELVENODtbSetActiveTable("Channels")
                iniflags.HasChannelsAsapName = ELVENODtbTableFieldExists("ASAPName")
                diapush = False
                ' HasDiagPush becomes True as soon as one Channels record has an odd Type.
                For k = 1 To ELVENODtbTableRecordsCount
                    recordPointer = k
                    If CInt(ELVENODtbTableRecordSet("Type")) Mod 2 = 1 Then
                        diapush = True
                        Exit For
                    End If

                Next k
            Else
                diapush = False

            End If
            iniflags.HasDiagPush = diapush

            ' TabLearn also reports whether it has Start and Enable fields, written to flags 22
            ' and 27.
            If ELVENODtbTableExists("TabLearn") Then
                ELVENODtbSetActiveTable("TabLearn")
                ELVENODtbTableRecordsMoveFirst()
                If ELVENODtbTableFieldExists("Start") Then
                    iniflags.LearnHasStart = True
                End If

                If ELVENODtbTableFieldExists("Enable") Then
                    iniflags.LearnHasEnable = True
                End If

                iniflags.HasLearn = True
            End If
            If ELVENODtbTableExists("Reset") Then
                iniflags.HasReset = True

            End If

            If ELVENODtbTableExists("TabDiagReset") Then
                iniflags.HasDiagReset = True
            End If

            If ELVENODtbTableExists("TabDiagOUT") Then
                iniflags.HasDiagOut = True
            End If

            If ELVENODtbTableExists("TabDatalogger") Then
                iniflags.HasDatalogger = True
            End If

            If ELVENODtbTableExists("TabEngineOnOff") Then
                iniflags.HasEngineOnOff = True
            End If

            If ELVENODtbTableExists("TabDownloadAddresses") Then
                iniflags.HasDownloadAddresses = True
            End If

            If ELVENODtbTableExists("TabConfig") Then
                iniflags.HasConfig = True
            End If
            If ELVENODtbTableExists("TabDisplay") Then
                iniflags.HasDisplay = True
            End If
        End If

        iniflags.SpecialKey = 0

        ' The index is regenerated from the current spans on every save, so it always matches the
        ' data written.
        BuildTableIndex()

        ' With flag 3 set, index and data are encrypted through the agent; the data goes into a
        ' clone, so dataBuffer keeps its plain text for further edits.
        If ELVENODtbGetFlag(3) = 1 Then
            Dim BTmp32 As Remotable32AgentStartStop.Remotable32AgentStartStopClass = Nothing

            Dim Bremo32 As Remotable32AgentInterface.IRemotable32AgentInterface = Nothing

            Inizializzazione32AgentRemoting(BTmp32, Bremo32)

            If Bremo32 IsNot Nothing Then
                buff2 = indexBuffer
                Bremo32.BlowFishEncrypt(password, indexBuffer, buff2)
                indexBuffer = buff2
            End If

            If Bremo32 IsNot Nothing Then
                buff1 = CType(dataBuffer.Clone(), Byte())
                Bremo32.BlowFishEncrypt(password, dataBuffer, buff1)
            End If

            Bremo32 = Nothing

            BTmp32.Dispose()
            BTmp32 = Nothing

            ' Flag 28 records whether the password is one of those IsKnownKey recognises.
            If IsKnownKey(password) Then iniflags.SpecialKey = 1
        Else

            ' Without encryption plain copies of index and data are written.
            ReDim buff2(indexBuffer.Length - 1)

            Array.Copy(indexBuffer, buff2, indexBuffer.Length)

            ReDim buff1(dataBuffer.Length - 1)


            Array.Copy(dataBuffer, buff1, dataBuffer.Length)

        End If
        ' Zero-padded header length, e.g. 1014 becomes "0000001014", matching the ten digits the
        ' loader reads first.
        DTResult = Right("0000000000" & Trim(Str(headerLength)), 10)
        ' Flags 0 to 2 are written as 2, 0 and 2, the values the loader compares against to decide
        ' whether a file must be rewritten.
        ELVENODtbSetFlag(0, 2)
        ELVENODtbSetFlag(1, 0)
        ELVENODtbSetFlag(2, 2)
        ELVENODtbSetFlag(4, iniflags.Flag4)
        ELVENODtbSetFlag(5, iniflags.Flag5)
        ELVENODtbSetFlag(6, iniflags.Flag6)
        ' Booleans become 0 or 1 through Math.Abs, since CInt(True) is -1.
        ELVENODtbSetFlag(12, Math.Abs(CInt(iniflags.HasLearn)))
        ELVENODtbSetFlag(13, Math.Abs(CInt(iniflags.HasReset)))
        ELVENODtbSetFlag(14, Math.Abs(CInt(iniflags.HasDatalogger)))
        ELVENODtbSetFlag(15, Math.Abs(CInt(iniflags.HasDiagOut)))
        ELVENODtbSetFlag(16, Math.Abs(CInt(iniflags.HasEngineOnOff)))
        ELVENODtbSetFlag(17, Math.Abs(CInt(iniflags.HasDownloadAddresses)))
        ELVENODtbSetFlag(18, Math.Abs(CInt(iniflags.HasConfig)))
        ELVENODtbSetFlag(19, Math.Abs(iniflags.EcusOnMapCount))
        ELVENODtbSetFlag(20, Math.Abs(iniflags.FwOnMapCount))
        ELVENODtbSetFlag(21, Math.Abs(CInt(iniflags.HasDisplay)))
        ELVENODtbSetFlag(22, Math.Abs(CInt(iniflags.LearnHasStart)))
        ELVENODtbSetFlag(27, Math.Abs(CInt(iniflags.LearnHasEnable)))
        ELVENODtbSetFlag(23, Math.Abs(CInt(iniflags.HasDiagReset)))
        ELVENODtbSetFlag(24, Math.Abs(CInt(iniflags.HasChannelsAsapName)))
        ELVENODtbSetFlag(25, Math.Abs(CInt(iniflags.SingleEcu)))
        ELVENODtbSetFlag(26, Math.Abs(iniflags.MapInsideFw))
        ELVENODtbSetFlag(28, Math.Abs(iniflags.SpecialKey))
        ELVENODtbSetFlag(32, Math.Abs(iniflags.LoggableType))
        ELVENODtbSetFlag(29, Math.Abs(iniflags.ProtocolVersion))
        ELVENODtbSetFlag(30, Math.Abs(CInt(iniflags.HasDiagPush)))
        ELVENODtbSetFlag(31, Math.Abs(CInt(iniflags.HasPrgKernelHeader)))


        ' The header always ends with CR LF, whatever those two flag positions held before.
        headerBuffer(UBound(headerBuffer) - 1) = 13
        headerBuffer(UBound(headerBuffer) - 0) = 10


        ' Two right-aligned ten-column lengths plus CR LF, e.g. an index of 21 bytes and data of
        ' 235 give "        21       235", which the loader reads back as two ten-character fields
        ' and then skips the two line-end bytes.
        tmpl = Right(Space(10) & Str(UBound(buff2) + 1), 10) &
        Right(Space(10) & Str(UBound(buff1) + 1), 10) & vbCrLf
        buff3 = fileEncoding.GetBytes(DTResult)
        Dim buff33() As Byte = fileEncoding.GetBytes(tmpl)


        ' File order: ten-digit header length, header, length line, index, data.
        Dim preparelist(buff3.Length + headerBuffer.Length + buff33.Length + buff2.Length + buff1.Length - 1) As Byte
        Dim z As Integer = 0
        Array.ConstrainedCopy(buff3, 0, preparelist, z, buff3.Length)
        z = z + buff3.Length
        Array.ConstrainedCopy(headerBuffer, 0, preparelist, z, headerBuffer.Length)
        z = z + headerBuffer.Length
        Array.ConstrainedCopy(buff33, 0, preparelist, z, buff33.Length)
        z = z + buff33.Length
        Array.ConstrainedCopy(buff2, 0, preparelist, z, buff2.Length)
        z = z + buff2.Length
        Array.ConstrainedCopy(buff1, 0, preparelist, z, buff1.Length)

        ' Up to three attempts with a 500 ms pause after each failure; only the third failure
        ' shows a message box.
        For c = 1 To 3


            Try
                nomefile = FreeFile()
                ' Opening for output and closing truncates the file, then the bytes are appended
                ' in binary.
                FileOpen(nomefile, databaseFileName, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
                FileClose(nomefile)

                Using writer As New System.IO.BinaryWriter(File.Open(databaseFileName, FileMode.Append, FileAccess.Write), System.Text.Encoding.UTF8)

                    writer.Write(preparelist)

                    writer.Close()
                End Using
                ' Cleared only after a successful write, so a failed save keeps the database
                ' marked as changed.
                DtbHasChanged = False
            Catch ex As Exception

                If c = 3 Then
                    tm1 = ""
                    tm1 = tm1 & "Exception:" & vbCrLf
                    tm1 = tm1 & ex.Message
                    tm1 = tm1 & vbCrLf & "Can't save the file:" & vbCrLf & databaseFileName & vbCrLf
                    If IsFileReadOnly(databaseFileName) Then
                        tm1 = tm1 & vbCrLf & "The file is read-only."
                    End If
                    MsgBox(tm1, MsgBoxStyle.Critical, "Error")
                End If
                System.Threading.Thread.Sleep(500)
                Continue For
            End Try
            Exit For
        Next c

    End Sub
    ''' <summary>
    ''' Converte la tabella attiva in testo e la inserisce nel buffer a partire dalla posizione indicata
    ''' </summary>
    ''' <param name="Buffin">Matrice da aggiornare</param>
    ''' <param name="bufferpunt">Puntatore di partenza della matrice e successivamente puntatore ottenuto</param>
    ''' <param name="reallunghezza">Lunghezza della parte dichiarativa della tabella</param>
    Private Sub SerializeActiveTable(ByRef Buffin() As Byte, ByRef bufferpunt As Integer, ByRef reallunghezza As Integer)
        Dim i As Integer, j As Integer, l As Integer
        Dim stringaTabella As String, DTStringa As String
        Dim listastringbyte() As Byte
        Dim sc As System.Collections.Generic.List(Of String)
        sc = New System.Collections.Generic.List(Of String)
        sc.Clear()
        ' Serialization format: TN|name, then FN, FT and FS lines, then one RE line per record,
        ' each field preceded by | and each line ending with CR LF.
        sc.Add("TN|")
        sc.Add(ELVENODtbTableName(ELVENOCurrentTableIndex) & vbCrLf)
        sc.Add("FN")
        For j = 1 To ELVENODtbTableFieldsCount
            sc.Add("|")
            If j = ELVENODtbTableFieldsCount Then
                sc.Add(tableFields(j).Name & vbCrLf)
            Else
                sc.Add(tableFields(j).Name)
            End If
        Next j
        sc.Add("FT")
        For j = 1 To ELVENODtbTableFieldsCount
            sc.Add("|")
            If j = ELVENODtbTableFieldsCount Then
                sc.Add(Trim(Str(tableFields(j).FieldType)) & vbCrLf)
            Else
                sc.Add(Trim(Str(tableFields(j).FieldType)))
            End If
        Next j
        sc.Add("FS")
        For j = 1 To ELVENODtbTableFieldsCount
            sc.Add("|")
            If j = ELVENODtbTableFieldsCount Then
                sc.Add(Trim(Str(tableFields(j).Size)) & vbCrLf)
            Else
                sc.Add(Trim(Str(tableFields(j).Size)))
            End If
        Next j
        ' Length of the declaration part alone, later returned as the offset of the first RE line.
        DTStringa = Trim(DaListaAStringaJoinWithNothing(sc))
        For i = 1 To ELVENODtbTableRecordsCount
            sc.Add("RE")
            For j = 1 To ELVENODtbTableFieldsCount
                sc.Add("|")
                If j = ELVENODtbTableFieldsCount Then
                    sc.Add(cellData(j, i) & vbCrLf)
                Else
                    sc.Add(cellData(j, i))
                End If

            Next j
        Next i
        stringaTabella = Trim(DaListaAStringaJoinWithNothing(sc))
        sc.Clear()
        listastringbyte = fileEncoding.GetBytes(stringaTabella)
        ' l is the change in span length, new byte count minus old count EndPos - StartPos + 1, so
        ' the buffer is resized to the final size before the tail is copied back.
        l = UBound(listastringbyte) - (tables(ELVENOCurrentTableIndex).EndPos - tables(ELVENOCurrentTableIndex).StartPos)
        ReDim Preserve Buffin(UBound(dataBuffer) + l)
        ' On entry bufferpunt is StartPos - 1; the text is written from StartPos and bufferpunt
        ' ends on its last byte.
        bufferpunt = bufferpunt + 1
        Array.ConstrainedCopy(listastringbyte, 0, Buffin, bufferpunt, UBound(listastringbyte) + 1)
        bufferpunt = bufferpunt + UBound(listastringbyte)
        reallunghezza = Len(DTStringa)
    End Sub
    ''' <summary>
    ''' Restituisce il setting di un flag per gli indici delle impostazioni della tabella iniziale  
    ''' </summary>
    ''' <param name="Indice">indice del flag da leggere</param>
    ''' <returns>Valore impostazione del flag richiesto</returns>
    Function ELVENODtbGetFlag(ByVal Indice As Integer) As Byte
        ' Each flag is one ASCII digit: byte 50 reads as 2, a non-digit reads as 0, and indexes
        ' past the header read as 0.
        If Indice < (headerBuffer.Length) Then
            ELVENODtbGetFlag = Val(Chr(headerBuffer(Indice)))
        Else
            ELVENODtbGetFlag = 0
        End If
    End Function
    ''' <summary>
    ''' Modifica il valore di un flag della tabella iniziale
    ''' </summary>
    ''' <param name="Indice">Indice del flag da modificare</param>
    ''' <param name="Flag">Nuovo valore</param>
    Sub ELVENODtbSetFlag(ByVal Indice As Integer, ByVal Flag As Byte)
        ' Stores the first character of the decimal text, so values above 9 keep only their
        ' leading digit: 12 reads back as 1.
        headerBuffer(Indice) = Asc(Trim(Str(Flag)))
    End Sub
    ''' <summary>
    ''' Imposta la password di accesso al file 
    ''' </summary>
    ''' <param name="OldP">Vecchia password</param>
    ''' <param name="NewP">Nuova password</param>
    Sub ELVENODtbSetNewParola(ByVal OldP As String, ByVal NewP As String)
        ' The password changes only when OldP matches, but flag 3 follows NewP either way: an
        ' empty NewP clears it, any other value sets it.
        If password = OldP Then
            password = NewP
        End If
        If NewP = "" Then
            ELVENODtbSetFlag(3, 0)
        Else
            ELVENODtbSetFlag(3, 1)
        End If


        DtbHasChanged = True
    End Sub
    ''' <summary>
    ''' Ordina la tabella attiva in base ai valori del campo indicato
    ''' </summary>
    ''' <param name="OrderField">Nome del campo tramite il quale effettuare l'ordinamento</param>
    Sub ELVENODtbTableSortRecords(ByVal OrderField As String)
        Dim puntatore As Integer, j As Integer, ik As Integer, idx As Integer, fft As Integer, l As Integer
        If isLoaded Then
            Dim puntatorefinetabella As Integer
            Dim arrayDate() As NumericSortItem
            Dim arrayStringa() As StringSortItem
            Dim arrvoid(,) As String
            ' The sort column is found by exact name among the grid's columns; an unknown name
            ' leaves the table unchanged.
            puntatorefinetabella = UBound(cellData, 1)
            puntatore = 0
            For j = 1 To puntatorefinetabella
                If tableFields(j).Name = OrderField Then
                    puntatore = j
                    ik = tableFields(j).FieldType
                    Exit For
                End If
            Next j
            If puntatore <> 0 Then
                idx = ELVENODtbTableRecordsCount
                ReDim arrvoid(ELVENODtbTableFieldsCount, ELVENODtbTableRecordsCount)
                ' FieldType 10 sorts as text, every other type by its numeric Val value; with no
                ' records the index arrays are empty and the sort calls do nothing.
                If ik = 10 Then 'campo stringa
                    ReDim arrayStringa(idx - 1)

                    For j = 0 To idx - 1
                        ELVENODtbTableRecordsPointerOut = j + 1
                        arrayStringa(j).Index = j
                        ' The "A" prefix makes empty cells compare as the string "A" rather than
                        ' Nothing.
                        arrayStringa(j).Value = "A" & ELVENODtbTableRecordSetByIndex(puntatore)
                    Next j
                    SortStrings(arrayStringa, 0, idx - 1)
                    For j = 0 To idx - 1
                        fft = arrayStringa(j).Index
                        For l = 1 To ELVENODtbTableFieldsCount

                            ' Sorted position j takes the row whose zero-based origin is stored in
                            ' Index, so record fft + 1 moves to record j + 1.
                            arrvoid(l, j + 1) = cellData(l, fft + 1)
                        Next l

                    Next j
                Else

                    ReDim arrayDate(idx - 1)
                    For j = 0 To idx - 1
                        recordPointer = j + 1

                        arrayDate(j).Index = j
                        arrayDate(j).Value = Val(ELVENODtbTableRecordSetByIndex(puntatore))
                    Next j
                    SortNumeric(arrayDate, 0, idx - 1)
                    For j = 0 To idx - 1
                        fft = arrayDate(j).Index
                        For l = 1 To ELVENODtbTableFieldsCount

                            arrvoid(l, j + 1) = cellData(l, fft + 1)
                        Next l

                    Next j
                End If
                ' arrvoid has the grid's exact shape, so the copy replaces every row in sorted
                ' order; the pointer is left on the last record.
                Array.Copy(arrvoid, cellData, arrvoid.Length)
                TableHasChanged = True
                DtbHasChanged = True

            End If

        End If
    End Sub
    ''' <summary>
    ''' Writes one TM|name|start|datastart|end line with CR LF per table from the spans in tables(),
    ''' and this text becomes the new index buffer; ParseTableIndex reads it back on the next load.
    ''' </summary>
    Private Sub BuildTableIndex()
        Dim i As Integer
        Dim TabelleAscii2_FileTabelle_p0 As String
        Dim cval As System.Collections.Generic.List(Of String)
        cval = New System.Collections.Generic.List(Of String)
        cval.Clear()

        For i = 1 To ELVENODtbTablesCount
            cval.Add("TM")
            cval.Add("|")
            cval.Add(Trim(tables(i).Name))
            cval.Add("|")
            cval.Add(Trim(Str(tables(i).StartPos)))
            cval.Add("|")
            cval.Add(Trim(Str(tables(i).DataStartPos)))
            cval.Add("|")
            cval.Add(Trim(Str(tables(i).EndPos)) & vbCrLf)

        Next i
        TabelleAscii2_FileTabelle_p0 = Trim(DaListaAStringaJoinWithNothing(cval))
        cval.Clear()
        indexBuffer = fileEncoding.GetBytes(TabelleAscii2_FileTabelle_p0)

    End Sub
    ''' <summary>
    ''' Recursive quicksort by Value over positions i to j, using the first element as pivot: l
    ''' moves right to a value above the pivot, k moves left to a value at or below it, they swap
    ''' until they cross, and the pivot is then swapped into k. For [3, 1, 2], pivot 3 ends at
    ''' position 2 giving [2, 1, 3], and the two-element range 0 to 1 is swapped directly into [1,
    ''' 2, 3]. Equal keys can change order.
    ''' </summary>
    Private Sub SortNumeric(ByRef arrUlDAm() As NumericSortItem, ByVal i As Integer, ByVal j As Integer)
        Dim food As NumericSortItem
        Dim l As Integer
        Dim k As Integer
        Dim Bpos As NumericSortItem
        If i < j Then
            l = i + 1
            If j = l Then
                If arrUlDAm(i).Value > arrUlDAm(j).Value Then
                    food = arrUlDAm(i)
                    arrUlDAm(i) = arrUlDAm(j)
                    arrUlDAm(j) = food
                End If
            Else
                Bpos = arrUlDAm(i)
                k = j
                Do Until arrUlDAm(l).Value > Bpos.Value Or l >= j
                    l = l + 1
                Loop
                Do Until arrUlDAm(k).Value <= Bpos.Value
                    k = k - 1
                Loop
                Do While l < k
                    food = arrUlDAm(l)
                    arrUlDAm(l) = arrUlDAm(k)
                    arrUlDAm(k) = food
                    Do
                        l = l + 1
                    Loop While arrUlDAm(l).Value <= Bpos.Value
                    Do
                        k = k - 1
                    Loop While arrUlDAm(k).Value > Bpos.Value
                Loop
                food = arrUlDAm(k)
                arrUlDAm(k) = arrUlDAm(i)
                arrUlDAm(i) = food
                SortNumeric(arrUlDAm, i, k - 1)
                SortNumeric(arrUlDAm, k + 1, j)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same quicksort as SortNumeric, comparing the Value strings with the &gt; operator.
    ''' </summary>
    Private Sub SortStrings(ByRef arrUlDAm() As StringSortItem, ByVal i As Integer, ByVal j As Integer)
        Dim food As StringSortItem
        Dim l As Integer
        Dim k As Integer
        Dim Bpos As StringSortItem
        If i < j Then
            l = i + 1
            If j = l Then
                If arrUlDAm(i).Value > arrUlDAm(j).Value Then
                    food = arrUlDAm(i)
                    arrUlDAm(i) = arrUlDAm(j)
                    arrUlDAm(j) = food

                End If
            Else
                Bpos = arrUlDAm(i)

                k = j
                Do Until arrUlDAm(l).Value > Bpos.Value Or l >= j
                    l = l + 1
                Loop
                Do Until arrUlDAm(k).Value <= Bpos.Value
                    k = k - 1
                Loop
                Do While l < k
                    food = arrUlDAm(l)
                    arrUlDAm(l) = arrUlDAm(k)
                    arrUlDAm(k) = food
                    Do
                        l = l + 1
                    Loop While arrUlDAm(l).Value <= Bpos.Value
                    Do
                        k = k - 1
                    Loop While arrUlDAm(k).Value > Bpos.Value
                Loop
                food = arrUlDAm(k)
                arrUlDAm(k) = arrUlDAm(i)
                arrUlDAm(i) = food
                SortStrings(arrUlDAm, i, k - 1)
                SortStrings(arrUlDAm, k + 1, j)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Verifica se il codice fornito è uno dei codici riconosciuti
    ''' </summary>
    ''' <param name="trythis">Codice da verificare</param>
    ''' <returns>Result confronto</returns>
    Function ELVENODtbIsCool(ByVal trythis As String) As Boolean
        ' Exposes IsKnownKey to callers.
        ELVENODtbIsCool = IsKnownKey(trythis)
    End Function
    ''' <summary>
    ''' Keeps one backup next to a writable database: the name is the file name without its last
    ''' three characters plus the extension from BakOldExtension, so a three-character extension is
    ''' assumed. An existing writable backup is deleted first, then the file is copied and the
    ''' copy's write time set to now. Copy and delete errors are ignored.
    ''' </summary>
    Private Sub BackupFile(ByVal filesalvo As String)
        If Not IsFileReadOnly(filesalvo) Then
            Dim estxx As String
            estxx = GallaNor.BriraLix.BakOldExtension(filesalvo)
            If File.Exists(Left(filesalvo, Len(filesalvo) - 3) & estxx) Then
                If Not IsFileReadOnly(Left(filesalvo, Len(filesalvo) - 3) & estxx) Then
                    Try

                        File.Delete(Left(filesalvo, Len(filesalvo) - 3) & estxx)
                    Catch ex As Exception

                    End Try
                End If
            End If
            If Not File.Exists(Left(filesalvo, Len(filesalvo) - 3) & estxx) Then
                Try
                    File.Copy(filesalvo, Left(filesalvo, Len(filesalvo) - 3) & estxx)
                    File.SetLastWriteTime(Left(filesalvo, Len(filesalvo) - 3) & estxx, Now)
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Walks backward from the last byte down to index 1, collecting bytes above code 32 until six
    ''' are found; r2 receives the index of the last such byte, 0 if none. For data ending in
    ''' TN|-&gt;! CR LF the result is TN|-&gt;! and r2 is the index of !.
    ''' </summary>
    Private Function LastSixCharacters(ByVal t1 As Byte(), ByRef r2 As Integer) As String
        Dim r1 As Integer, risultato As String
        r2 = 0
        risultato = ""
        For r1 = UBound(t1) To 1 Step -1
            If t1(r1) > 32 Then
                If r2 = 0 Then r2 = r1
                risultato = Chr(t1(r1)) & risultato
                If Len(risultato) = 6 Then Exit For
            End If
        Next r1
        LastSixCharacters = risultato

    End Function
    ''' <summary>
    ''' Moves the buffer contents so they start at the first TN| found before the last three bytes
    ''' and returns that offset in r2; when TN| is already at 0 or absent, the buffer is unchanged
    ''' and r2 is 0.
    ''' </summary>
    Private Sub TrimToFirstTable(ByRef t1() As Byte, ByRef r2 As Integer)
        Dim i As Integer
        r2 = 0
        Do While i < UBound(t1) - 3
            If Chr(t1(i)) = "T" And Chr(t1(i + 1)) = "N" And Chr(t1(i + 2)) = "|" Then
                r2 = i
                Exit Do
            End If
            i = i + 1
        Loop
        If r2 > 0 Then
            Dim bufflexp As Integer = UBound(t1) - r2 + 1
            Dim buff(bufflexp - 1) As Byte
            Array.Copy(t1, r2, buff, 0, bufflexp)
            Array.Copy(buff, 0, t1, 0, bufflexp)
            ReDim Preserve t1(bufflexp - 1)
        End If

    End Sub
    ''' <summary>
    ''' Removes trailing CR, LF and space bytes so the closing marker becomes the last bytes of the
    ''' buffer.
    ''' </summary>
    Private Sub TrimTrailingBlanks(ByRef t1() As Byte)
        Dim i As Integer, k As Integer
        k = 0
        i = UBound(t1)
        Do While t1(i) = 10 Or t1(i) = 13 Or t1(i) = 32
            k = k + 1
            i = i - 1
        Loop
        If k > 0 Then
            ReDim Preserve t1(UBound(t1) - k)
        End If

    End Sub
    ''' <summary>
    ''' Exact comparison of a password against a fixed list; the result sets header flag 28 on save
    ''' and is returned by ELVENODtbIsCool.
    ''' </summary>
    Private Function IsKnownKey(ByVal data As String) As Boolean
        Select Case data
            Case "KEY_PLACEHOLDER_1", "KEY_PLACEHOLDER_2", "KEY_PLACEHOLDER_3", "KEY_PLACEHOLDER_4"
                IsKnownKey = True
            Case Else
                IsKnownKey = False
        End Select
    End Function
    ''' <summary>
    ''' Starts with UTF-8 and empty buffers, except dataBuffer, which is given a single element;
    ''' nothing is loaded.
    ''' </summary>
    Public Sub New()
        fileEncoding = System.Text.Encoding.UTF8

        disposed = False
        ReDim indexBuffer(-1)
        ReDim dataBuffer(-1)
        ReDim workBuffer(-1)
        ReDim headerBuffer(-1)
        recordPointer = 0
        ReDim dataBuffer(0)
    End Sub

    ''' <summary>
    ''' On an explicit Dispose a writable named database is saved, which writes only if changes are
    ''' pending; DtbHasChanged is then cleared so a later call cannot save again.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        If Not Me.disposed Then
            If disposing Then
                If databaseFileName <> "" Then
                    If Not IsFileReadOnly(databaseFileName) Then Call ELVENODtbSave()
                End If
                DtbHasChanged = False

            End If

        End If
        Me.disposed = True
    End Sub

    ''' <summary>
    ''' Fills header flags for a converted file: flag 10 from the extension, the feature flags 12 to
    ''' 18 and 23 from the presence of exactly named tables, and flag 3 from whether a password was
    ''' given. TabDisplay and TabCan write no flag here.
    ''' </summary>
    Private Sub SetFlagsFromTables(ByVal nomefile As String, ByVal parola As String)
        Dim INIflags As HeaderFlags
        Dim tipofile As Byte
        Dim p As Integer

        Select Case UCase(GetExtension(nomefile))
            Case "DDB"
                tipofile = 2
            Case "PDB", "UDB"
                tipofile = 3
            Case "IDB"
                tipofile = 5
            Case "WDB", "CDB"
                tipofile = 4
            Case "SDB"
                tipofile = 1
        End Select
        ELVENODtbSetFlag(10, tipofile)
        For p = 1 To ELVENODtbTablesCount
            Dim ves2 As String
            ves2 = tables(p).Name


            Select Case ves2
                Case "TabLearn" ' servirà a SAFE VBDevice per sapere che questo protocollo prevede che il 
                    'device vada velocizzato lo scambio di informazioni durante la sessione di apprendimento
                    INIflags.HasLearn = True
                    ELVENODtbSetFlag(12, Math.Abs(CInt(INIflags.HasLearn)))

                Case "Reset"   ' Si deve invocare la funzione Reset 
                    INIflags.HasReset = True
                    ELVENODtbSetFlag(13, Math.Abs(CInt(INIflags.HasReset)))
                Case "TabDiagReset"
                    INIflags.HasDiagReset = True
                    ELVENODtbSetFlag(23, Math.Abs(CInt(INIflags.HasDiagReset)))
                Case "TabDiagOUT"
                    INIflags.HasDiagOut = True
                    ELVENODtbSetFlag(15, Math.Abs(CInt(INIflags.HasDiagOut)))
                Case "TabDatalogger"
                    INIflags.HasDatalogger = True
                    ELVENODtbSetFlag(14, Math.Abs(CInt(INIflags.HasDatalogger)))
                Case "TabEngineOnOff"
                    INIflags.HasEngineOnOff = True
                    ELVENODtbSetFlag(16, Math.Abs(CInt(INIflags.HasEngineOnOff)))
                Case "TabDownloadAddresses"
                    INIflags.HasDownloadAddresses = True
                    ELVENODtbSetFlag(17, Math.Abs(CInt(INIflags.HasDownloadAddresses)))
                Case "TabConfig"
                    INIflags.HasConfig = True
                    ELVENODtbSetFlag(18, Math.Abs(CInt(INIflags.HasConfig)))
                Case "TabDisplay"
                    INIflags.HasDisplay = True
                Case "TabCan"
                Case Else
            End Select
        Next p
        If parola = "" Then
            ELVENODtbSetFlag(3, 0)
        Else
            ELVENODtbSetFlag(3, 1)
        End If


    End Sub


#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs the save-on-dispose logic, then tells the garbage collector that no finalizer call
        ' is needed.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


End Class
