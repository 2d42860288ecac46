' Builds and converts calibration data for descriptor-driven devices. It sizes descriptor buffers
' from the byte extents in the device dataset's calibration tables. It reorders and fills
' descriptor objects from database rows, including breakpoint rows resolved through shared axes.
' It turns S-record, whitespace-separated decimal text or XML-wrapped base64 calibration files
' into zero-based byte arrays. It writes fixed-width name, date and checksum fields into table
' buffers. CalibrationASCIIFormatOrXML and ConvertiTabellaInBinarioBase0ContenutoInHybridData
' share the XML extensions and the text parser ConvertiTabellaInArrayBase0, so a buffer accepted
' as text by the first is one the second can convert.
Imports GallaNor.ECTCurveMapMethods
Imports GallaNor.ECTCalibrationClass
Imports TorriRix.DBMatrixClass
Imports TorriRix
Imports LandaVik
Imports LandaVik.LorneNex
Imports System.IO
Imports GallaNor.CommonModuleAC
Imports LandaVik.StringModule
Imports System.Text
Imports LandaVik.FileModule
Imports System.Xml
Imports LandaVik.ArrayModule
Imports LandaVik.CustomDebug
Imports LandaVik.ECTGeneralMethods
Imports GallaNor.ECTGeneralMethodsCalibration

Partial Public Module ECTCalibrationMethods


    ''' <summary>
    ''' Appends a clone of b(i) to a, growing a by exactly one slot per call. o is incremented
    ''' before use, so with o = 0 the first object lands at index 1 and index 0 is never written.
    ''' The ByRef o lets repeated calls keep appending. The stored object is the one returned by
    ''' b(i).Clone(), not b(i) itself.
    ''' </summary>
    Private Sub MemorizzaOggettoDescrittoreConDimensioneRaddoppiabile(ByRef a() As OggettoDescrittoreClassFromDatabase, b() As OggettoDescrittoreClassFromDatabase, ByVal i As Integer, ByRef o As Integer)
        o = o + 1
        ReDim Preserve a(o)
        a(o) = New OggettoDescrittoreClassFromDatabase()
        a(o) = DirectCast(b(i).Clone(), OggettoDescrittoreClassFromDatabase)
    End Sub


    ''' <summary>
    ''' calcolo dimensione byte array descrittore calibrazione da database
    ''' </summary>
    ''' <param name="DeviceDataSet">dataset dispositivo</param>
    ''' <returns>dimensione byte array descrittore calibrazione da database</returns>
    Public Function DimensioneDescrittore(ByVal DeviceDataSet As DataSet, ByVal CalibrationTypeID As String) As Integer
        ' Returns the highest end byte (OffsetByte + NByte) over every row of the given
        ' calibration type in the scalar, vector, shared-axis, curve, map and cuboid tables. For
        ' example, rows (10,4) and (12,1) give 14. With no matching rows the result is 0.
        ' CalibrationSharedAxes is optional, but the other five tables must exist. A DBNull in
        ' OffsetByte or NByte makes CInt throw.
        Dim ML As Integer = 0
        ' scalars
        For Each dr As DataRow In DeviceDataSet.Tables("CalibrationLimits").Select("CalibrationTypeID='" & CalibrationTypeID & "'")
            If ML < CInt(dr.Item("OffsetByte")) + CInt(dr.Item("NByte")) Then ML = CInt(dr.Item("OffsetByte")) + CInt(dr.Item("NByte"))
        Next
        ' byte vectors
        For Each dr As DataRow In DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID='" & CalibrationTypeID & "'")
            If ML < CInt(dr.Item("OffsetByte")) + CInt(dr.Item("NByte")) Then ML = CInt(dr.Item("OffsetByte")) + CInt(dr.Item("NByte"))
        Next

        ' ASSI CONDIVISI
        If DeviceDataSet.Tables.Contains("CalibrationSharedAxes") Then
            For Each dr As DataRow In DeviceDataSet.Tables("CalibrationSharedAxes").Select("CalibrationTypeID='" & CalibrationTypeID & "'")
                If ML < CInt(dr.Item("OffsetByte")) + CInt(dr.Item("NByte")) Then ML = CInt(dr.Item("OffsetByte")) + CInt(dr.Item("NByte"))
            Next
        End If


        ' arrays
        For Each dr As DataRow In DeviceDataSet.Tables("CalibrationCurves").Select("CalibrationTypeID='" & CalibrationTypeID & "'")
            If ML < CInt(dr.Item("OffsetByte")) + CInt(dr.Item("NByte")) Then ML = CInt(dr.Item("OffsetByte")) + CInt(dr.Item("NByte"))
        Next
        For Each dr As DataRow In DeviceDataSet.Tables("CalibrationMaps").Select("CalibrationTypeID='" & CalibrationTypeID & "'")
            If ML < CInt(dr.Item("OffsetByte")) + CInt(dr.Item("NByte")) Then ML = CInt(dr.Item("OffsetByte")) + CInt(dr.Item("NByte"))
        Next
        For Each dr As DataRow In DeviceDataSet.Tables("CalibrationCuboids").Select("CalibrationTypeID='" & CalibrationTypeID & "'")
            If ML < CInt(dr.Item("OffsetByte")) + CInt(dr.Item("NByte")) Then ML = CInt(dr.Item("OffsetByte")) + CInt(dr.Item("NByte"))
        Next
        Return ML
    End Function

    ''' <summary>
    ''' Objects occupy indices 1 to UBound and slot 0 is ignored. Entry i of ordinati refers to
    ''' Oggetti(i + 1). Its sort key is the start position in bytes including the bit fraction, so
    ''' QByte 4 with QBit 4 gives 4.5.
    ''' </summary>
    Public Sub RiordinaOggettiInBaseAOffset(ByRef Oggetti() As OggettoDescrittoreClassFromDatabase)
        Dim i, dimensione As Integer
        dimensione = UBound(Oggetti)
        Dim ordinati(dimensione - 1) As QtypElement
        For i = 0 To dimensione - 1
            ordinati(i).Index = i
            ordinati(i).Value = Val(Oggetti(i + 1).byte_inizio.QByte + Oggetti(i + 1).byte_inizio.QBit / 8)
        Next
        ' After sorting, ordinati(i).Index is the zero-based original position of the object that
        ' belongs at sorted position i, hence the +1 when it is read back.
        QuickSortNumbers(ordinati, 0, dimensione - 1)
        Dim copiaOggetti(dimensione) As OggettoDescrittoreClassFromDatabase
        For i = 1 To UBound(copiaOggetti)
            copiaOggetti(i) = New OggettoDescrittoreClassFromDatabase
        Next
        ' Only object references are rearranged. copiaOggetti is needed because writing straight
        ' into Oggetti would overwrite entries not yet moved. With UBound 0 every loop is skipped
        ' and the array is unchanged.
        For i = 0 To dimensione - 1
            copiaOggetti(i + 1) = Oggetti(ordinati(i).Index + 1)
        Next
        For i = 0 To dimensione - 1
            Oggetti(i + 1) = copiaOggetti(i + 1)
        Next
    End Sub

    ''' <summary>
    ''' riempie i campi dell'oggetto in base al tipo di variabile passata come ritorno (variabile di ritorno, puntatore a funzione o breakpoint)
    ''' </summary>
    ''' <param name="DeviceDataSet"></param>
    ''' <param name="Riga">riga della tabella del database di provenienza della variabile</param>
    ''' <param name="PrefixAndUnderscore">prefisso delle colonne da convertire (stringa vuota per le scalar, variabili di ritorno e puntatori a funzione, seconda variable per breakpoint)</param>
    ''' <param name="IndiceRiga">indice della riga PC</param>
    ''' <param name="Oggetti">array per argomenti e variabili</param>
    ''' <param name="indiceoggetto">indice della variabile di ritorno</param>
    ''' <returns>successo operazione</returns>
    Public Function ConvertiRigaArray(ByVal DeviceDataSet As DataSet, ByVal CalibrationTypeID As String, ByVal Riga As DataRow, PrefixAndUnderscore As String, IndiceRiga As Integer, ByRef Oggetti() As OggettoDescrittoreClassFromDatabase, ByVal indiceoggetto As Integer) As Boolean


        ' Fills the scaling, increments, label, edit limits and reference channel of one
        ' descriptor row from a database row, reading columns named PrefixAndUnderscore plus a
        ' suffix.
        Dim riOK As Boolean = True
        Dim tipo As Integer = Oggetti(indiceoggetto).tipo
        ' Return-variable and YPFC objects are only filled from the "Var_" columns. Any other
        ' prefix leaves them untouched and still reports success.
        If tipo = ObjectType.RETVAR Or tipo = ObjectType.YPFC Then
            If PrefixAndUnderscore <> "Var_" Then
                Return True
            End If
        End If


        ' Scaling comes first. If it fails, nothing else about the row is written.
        riOK = RicavaOggettiDescrittore_GetScala(DeviceDataSet, CalibrationTypeID, Riga, PrefixAndUnderscore, Oggetti(indiceoggetto), IndiceRiga)
        If riOK = False Then
            Return False
        End If
        If PrefixAndUnderscore = "Var_" Then

            ' se è cambiamento percentuale setto l'increment id 
            If Riga.Table.Columns.Contains("Var_IncrementID") Then
                ' CStr throws if this column holds DBNull. An empty ID means no increments are
                ' defined, and IncrementiDefiniti stays as it was.
                Dim incrementID As String = CStr(Riga.Item("Var_IncrementID"))
                If incrementID <> "" Then
                    Dim dri() As DataRow = DeviceDataSet.Tables("Increments").Select("ID='" & incrementID & "'")
                    ' A non-empty IncrementID with no matching Increments row is treated as a
                    ' failure.
                    If dri.Length < 1 Then
                        Return False
                    End If

                    Dim tipoIncremento As Integer = CInt(dri(0)("Type"))
                    ' Increment Type 1 marks a percentage change, and any other value marks an
                    ' algebraic change. Both increment pairs are stored either way.
                    Dim cambiamentoPercentuale As Boolean = tipoIncremento = 1

                    Oggetti(indiceoggetto).db_PercentChange = cambiamentoPercentuale
                    Oggetti(indiceoggetto).db_IncrementoIngBase = CDbl(dri(0)("AlgebraicSmallIncrement"))
                    Oggetti(indiceoggetto).db_IncrementoIngShift = CDbl(dri(0)("AlgebraicLargeIncrement"))
                    Oggetti(indiceoggetto).db_IncrementoPercBase = CDbl(dri(0)("PercentageSmallIncrement"))
                    Oggetti(indiceoggetto).db_IncrementoPercShift = CDbl(dri(0)("PercentageLargeIncrement"))
                    Oggetti(indiceoggetto).IncrementiDefiniti = True
                End If
            End If


        End If

        Oggetti(indiceoggetto).riga(IndiceRiga).VarName = CStr(Riga(PrefixAndUnderscore & "Label"))
    

        ' When the edit limits equal the physical limits, the physical ones are copied and the
        ' flag is left as it was. Otherwise the edit limits are used and the flag is set. For
        ' example, Min 0 / Max 100 with MinEdit 10 / MaxEdit 100 gives 10..100 with the flag True.
        If ((CDbl(Riga(PrefixAndUnderscore & "Min")) = CDbl(Riga(PrefixAndUnderscore & "MinEdit"))) And (CDbl(Riga(PrefixAndUnderscore & "Max")) = CDbl(Riga(PrefixAndUnderscore & "MaxEdit")))) Then
            Oggetti(indiceoggetto).riga(IndiceRiga).MinEdit = CDbl(Riga(PrefixAndUnderscore & "Min"))
            Oggetti(indiceoggetto).riga(IndiceRiga).MaxEdit = CDbl(Riga(PrefixAndUnderscore & "Max"))
        Else
            Oggetti(indiceoggetto).riga(IndiceRiga).MinEdit = CDbl(Riga(PrefixAndUnderscore & "MinEdit"))
            Oggetti(indiceoggetto).riga(IndiceRiga).MaxEdit = CDbl(Riga(PrefixAndUnderscore & "MaxEdit"))
            Oggetti(indiceoggetto).riga(IndiceRiga).MinMaxEditflag = True
        End If

        If CStr(Riga(PrefixAndUnderscore & "ReferenceChannel")) <> "" Then


            Oggetti(indiceoggetto).riga(IndiceRiga).ReferenceChannelStatTabOFactoryName = CStr(Riga(PrefixAndUnderscore & "ReferenceChannel"))

        Else
            ' An empty reference channel becomes "-1" only when the flag is set. Because the flag
            ' is never cleared here, a True left from an earlier fill also triggers this.
            If Oggetti(indiceoggetto).riga(IndiceRiga).MinMaxEditflag Then

                Oggetti(indiceoggetto).riga(IndiceRiga).ReferenceChannelStatTabOFactoryName = "-1"
            End If
        End If

        Return True
    End Function


    ''' <summary>
    ''' gets breakpoints row
    ''' </summary>
    ''' <param name="riga"></param>
    ''' <param name="prefisso"></param>
    ''' <param name="prefissoCorretto"></param>
    ''' <param name="tipoConAssiCondivisi"></param>
    ''' <returns></returns>
    ''' <remarks>20181231
    ''' </remarks>
    Public Function GetBpRow(riga As DataRow, prefisso As String, ByRef prefissoCorretto As String, ByRef tipoConAssiCondivisi As Boolean) As DataRow
        ' Resolves which row and column prefix hold the breakpoint data for a calibration row.
        Select Case CInt(riga.Item("Type"))
            Case ECTCurveMapMethods.ObjectType.CURVEVV,
                 ECTCurveMapMethods.ObjectType.MAPPV,
                 ECTCurveMapMethods.ObjectType.CUBOIDPV,
                 ECTCurveMapMethods.ObjectType.CUBOIDVV,
                ECTCurveMapMethods.ObjectType.YCBCB,
                  ECTCurveMapMethods.ObjectType.YMFMF
                ' For these shared-axis types, the breakpoint comes from CalibrationSharedAxes
                ' under the "BreakPoint1_" prefix. The match is on the FactoryName found in riga
                ' under the caller's prefix.
                tipoConAssiCondivisi = True
                prefissoCorretto = "BreakPoint1_"
                Dim SADataRows As DataRow() = New DataRow() {}

                If riga.Table.DataSet.Tables.Contains("CalibrationSharedAxes") Then
                    SADataRows = riga.Table.DataSet.Tables("CalibrationSharedAxes").Select("FactoryName='" & CStr(riga(prefisso & "FactoryName")) & "'")
                End If
                ' Nothing is returned when the shared-axes table is absent or has zero or several
                ' matching names. tipoConAssiCondivisi is still True in that case, so callers must
                ' test for Nothing.
                If SADataRows.Length = 1 Then
                    Return SADataRows(0)
                Else
                    Return Nothing
                End If

            ' All other types use the passed row and prefix unchanged.
            Case Else
                tipoConAssiCondivisi = False
                prefissoCorretto = prefisso
                Return riga
        End Select
    End Function

    ''' <summary>
    ''' Gets the SelectionFilter for CalibrationTable
    ''' </summary>
    ''' <param name="dt"></param>
    ''' <param name="CalibrationTypeID"></param>
    ''' <param name="OnlyOpen">false in read only mode</param>
    ''' <param name="OnlyWithAsapName">returns datarows where ASAPName is not empty if set to true</param>
    ''' <returns>string filter for Select operations</returns>
    ''' <remarks>20190314 used by SelectionFilter for CalibrationTable
    ''' added OnlyWithAsapName to exclude non visible descriptors</remarks>
    Public Function SelectionFilter(dt As DataTable, CalibrationTypeID As String, OnlyOpen As Boolean, OnlyWithAsapName As Boolean, commonExtraFilter As String) As String
        ' Builds a DataTable.Select filter. For example, ("CAL1", True, True, "") on a table with
        ' ASAPName gives "CalibrationTypeID='CAL1' AND (Open = True) AND (ASAPName <> '')".
        Dim onlyOpenStr As String = ""
        If OnlyOpen Then onlyOpenStr = " AND (Open = True)"

        Dim OnlyWithAsapNameStr As String = ""

        ' The ASAPName clause is added only when the column exists, because Select fails on an
        ' unknown column name.
        If (dt.Columns.Contains("ASAPName")) And OnlyWithAsapName Then
            OnlyWithAsapNameStr = " AND (ASAPName <> '')"
        End If
        ' commonExtraFilter is appended verbatim, so it must carry its own leading " AND ...".
        Return "CalibrationTypeID='" & CalibrationTypeID & "'" & onlyOpenStr & OnlyWithAsapNameStr & commonExtraFilter

    End Function

    ''' <summary>
    ''' Checks if CalibrationsValidationResult is true for project DB. Returns false if database is not project.
    ''' </summary>
    ''' <param name="db">db to check</param>
    ''' <returns></returns>
    ''' <remarks>20180914</remarks>
    Public Function CalibrazioniValide(db As DataSet) As Boolean
        ' The outcome, case by case: no CalibrationTypes gives False. No ELFData gives True. An
        ' empty ELFName in the first ELFData row gives True. Otherwise the first ValidationResult
        ' row decides, or False if that table is absent. An empty ELFData or ValidationResult
        ' table makes Rows(0) throw.
        If db.Tables.Contains("CalibrationTypes") Then
            If db.Tables.Contains("ELFData") Then
                Dim ELFDatadr As DataRow = db.Tables("ELFData").Rows(0)
                Dim ELFname As String = UCase(StringaNonNull(ELFDatadr, "ELFName"))
                If ELFname <> "" Then


                    If db.Tables.Contains("ValidationResult") Then
                        Return CBool(db.Tables("ValidationResult").Rows(0).Item("CalibrationsValidationResult"))
                    Else
                        Return False

                    End If
                Else
                    Return True 'descriptor
                End If
            Else
                Return True ' per prudenza su db vecchi
            End If
        End If
        Return False ' not valid db


    End Function

    ''' <summary>
    ''' converte record s19 in array di byte
    ''' </summary>
    ''' <param name="readableOriginalCalibrationBuffer">buffer record s19</param>
    ''' <param name="Buffer">destinazione index 0 byte array</param>
    ''' <returns>esito conversione</returns>
    ''' <remarks>20181102
    ''' </remarks>
    Public Function ConvertiDaSrecord(readableOriginalCalibrationBuffer As Byte(), ByRef Buffer As Byte(), ByRef errormessage As String, memStartAddress As UInteger, memEndAddress As UInteger) As Integer
        Dim rc As Integer = 1
        ' The converter works file to file, so its output goes to a fresh random file in the temp
        ' folder.
        Dim kTemp As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        If File.Exists(kTemp) Then SafeKill(kTemp)
        Using obj As New HybridData(readableOriginalCalibrationBuffer)
            ' HybridData exposes the input bytes under a file name for the converter. A return
            ' code of 0 means success, and any other value is an error code passed on to the
            ' caller.
            rc = s19tobin_doConversionEB(obj.Filename(False, ""), kTemp, 0, memStartAddress, memEndAddress)

            Try
                ' A failure here, for example when the converter wrote no output file, is ignored
                ' on purpose. The return code decides the result.
                File.SetAttributes(kTemp, FileAttributes.Hidden)
            Catch ex As Exception
            End Try

        End Using
        ' Buffer is replaced only on success. On failure it keeps its previous contents.
        If rc = 0 Then
            Buffer = My.Computer.FileSystem.ReadAllBytes(kTemp)
            errormessage = ""
        Else
            Const lenx As Integer = 255
            ' The message is preallocated as 255 spaces so the error-text routine has room to fill
            ' it up to that length.
            errormessage = Space(lenx)
            s19tobin_getErrorMsg(rc, errormessage, lenx)

        End If
        ' The temporary output is removed whether or not conversion succeeded.
        If File.Exists(kTemp) Then SafeKill(kTemp)
        Return rc
    End Function


    ''' <summary>
    ''' Writes a header of exactly LunghezzaMassimaInBytes UTF-8 bytes at offset. The header is the
    ''' trimmed table name, padded with spaces, with the date and time right-aligned when they fit.
    ''' A zero length returns before any ByRef output is touched.
    ''' </summary>
    Public Sub AggiornaIntestazioneBufferTabella(NomeTabellaRichiesto As String, LunghezzaMassimaInBytes As Integer, offset As Integer, BufferTabella_Scaricata() As Byte, ByRef Nometabella As String, ByRef DataTabella As String, ByRef OraTabella As String)
        If LunghezzaMassimaInBytes = 0 Then Exit Sub
        Nometabella = NomeTabellaRichiesto.Trim


        Dim StringaIntestazione As String
        Dim i As Integer
        Dim indexMax = UnicodeEncoding.UTF8.GetBytes(Nometabella).Length
        ' Trims the name one character at a time until its UTF-8 encoding fits. Characters can
        ' take several bytes, so the string length alone does not decide this.
        While indexMax > LunghezzaMassimaInBytes
            Nometabella = Nometabella.Substring(0, Nometabella.Length - 1)
            indexMax = UnicodeEncoding.UTF8.GetBytes(Nometabella).Length
        End While

        ' cerco di mettere data e ora
        If (LunghezzaMassimaInBytes - 17) >= indexMax Then ' almeno 1 spazio
            ' lascia spazio per data e ora
            DataTabella = " " & DataMeseGiornoAnno()
            OraTabella = " " & OreMinuti()

            ' faccio sta roba cosi a livello di byte ho la certezza che occupo al massimo LunghezzaMassimaInBytes
            Dim NameBytes As Byte() = UnicodeEncoding.UTF8.GetBytes(Nometabella)
            Dim DateTimeBytes As Byte() = UnicodeEncoding.UTF8.GetBytes(DataTabella & OraTabella)
            Dim EmptyBytes() As Byte = New Byte() {}
            ' The padding fills the gap between the name and the date/time, which pushes the
            ' timestamp to the end of the field. A zero or negative gap adds no padding.
            Dim difflen As Integer = LunghezzaMassimaInBytes - NameBytes.Length - DateTimeBytes.Length
            If difflen > 0 Then
                Array.Resize(EmptyBytes, difflen)
                For k = 0 To EmptyBytes.Length - 1
                    EmptyBytes(k) = CByte(ASCASCII(" "))
                Next
            End If
            Dim ConCatBytes As Byte() = ArrayHelper.ConcatArrayLINQ(NameBytes, EmptyBytes, DateTimeBytes)
            StringaIntestazione = UnicodeEncoding.UTF8.GetString(ConCatBytes)
        Else
            StringaIntestazione = Nometabella
        End If


        ' se è lunga tronco
        Dim MAXSTRINGABYTES As Integer
        Dim BYTEARRAY() As Byte
        MAXSTRINGABYTES = LunghezzaMassimaInBytes
        If MAXSTRINGABYTES = 0 Then MAXSTRINGABYTES = 32

        ' The second trim guarantees the final string never exceeds the field, even if the
        ' date/time text is longer than expected. It cuts from the end, so the time is lost first.
        Dim currentLength = UnicodeEncoding.UTF8.GetBytes(StringaIntestazione).Length
        While currentLength > MAXSTRINGABYTES
            StringaIntestazione = StringaIntestazione.Substring(0, StringaIntestazione.Length - 1)
            currentLength = UnicodeEncoding.UTF8.GetBytes(StringaIntestazione).Length
        End While

        Dim ByArrayStringaToBeDone As Byte()
        ByArrayStringaToBeDone = New Byte() {}
        ' vado a fill ByArrayStringaToBeDone con gli spazi minimali per completare
        If (MAXSTRINGABYTES - currentLength) > 0 Then
            ' Pads with spaces so BYTEARRAY is exactly MAXSTRINGABYTES long and the loop below can
            ' index it without overflow.
            Array.Resize(ByArrayStringaToBeDone, (MAXSTRINGABYTES - currentLength))


            For k = 0 To ByArrayStringaToBeDone.Length - 1
                ByArrayStringaToBeDone(k) = CByte(ASCASCII(" "))
            Next
        End If


        BYTEARRAY = ArrayHelper.ConcatArrayLINQ(UnicodeEncoding.UTF8.GetBytes(StringaIntestazione), ByArrayStringaToBeDone)

        For i = 0 To MAXSTRINGABYTES - 1
            ' Bytes that would fall past the end of the buffer are silently dropped, so a field
            ' near the end is written only partially.
            If UBound(BufferTabella_Scaricata) >= (offset + i) Then
                BufferTabella_Scaricata(offset + i) = BYTEARRAY(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' aggiorna il checksum all'offset indicato
    ''' </summary>
    ''' <param name="BufferTabella">buffer to be updated</param>
    ''' <param name="CheckSumArray">byte array from checksumser</param>
    ''' <param name="Size">size to be copied</param>
    ''' <param name="Offset">offset</param>
    Public Sub AggiornaCheckSumBufferTabella(ByVal BufferTabella() As Byte, ByVal CheckSumArray() As Byte, ByVal Size As Integer, Offset As Integer)
        ' The array argument is a reference, so writes land in the caller's buffer despite ByVal.
        ' Positions beyond the buffer are skipped. CheckSumArray must hold at least Size bytes.
        For i = 0 To Size - 1
            If (UBound(BufferTabella) >= (Offset + i)) Then
                BufferTabella(Offset + i) = CheckSumArray(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' legge il checksum all'offset indicato
    ''' </summary>
    ''' <param name="BufferTabella">source buffer</param>
    ''' <param name="CheckSumArray">byte array to be filled</param>
    ''' <param name="Size">size to be copied</param>
    ''' <param name="Offset">offset</param>
    Public Sub LeggiCheckSumBufferTabella(ByVal BufferTabella() As Byte, ByVal CheckSumArray() As Byte, ByVal Size As Integer, Offset As Integer)
        ' The reverse of AggiornaCheckSumBufferTabella. Checksum bytes whose source lies beyond
        ' the buffer keep their previous values.
        For i = 0 To Size - 1
            If (UBound(BufferTabella) >= (Offset + i)) Then
                CheckSumArray(i) = BufferTabella(Offset + i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' converts calibration in txt ascii format (ex non ibexbin) into base 0 array
    ''' </summary>
    ''' <param name="calibrationBuffer"></param>
    ''' <param name="VETTORE"></param>
    ''' <returns></returns>
    ''' <remarks>20181022</remarks>
    Public Function ConvertiTabellaInArrayBase0(calibrationBuffer As Byte(), ByRef VETTORE As Byte()) As Boolean
        Dim x As Integer
        Dim rc As Boolean = False
        Dim j As Integer = -1


        ' Parses ASCII text of decimal byte values separated by spaces, with lines ending in CR
        ' LF. For example, "12 7" + CRLF + "255" gives {12, 7, 255}.
        Dim ss2() As String = Split(System.Text.Encoding.ASCII.GetString(calibrationBuffer), vbCrLf)
        ' Each value needs at least one character, so the number of values cannot exceed the
        ' buffer length. The array is sized to that bound and shrunk at the end.
        ReDim VETTORE(calibrationBuffer.Length)


        For i = 0 To UBound(ss2)




            Dim k As String
            k = Trim(ss2(i))
            ' Collapses runs of spaces so that splitting on a single space yields only values,
            ' apart from possible empty strings that are skipped below.
            Do
                k = k.Replace("  ", " ")
            Loop Until Not k.Contains("  ")


            Dim ss() As String = Split(k, " ")
            For mi = 0 To UBound(ss)
                If ss(mi) <> "" Then
                    Try
                        x = CInt(ss(mi))
                        j += 1
                        ' A token that is not an integer, or is outside 0–255 (for example "256"),
                        ' throws and ends the parse with False. VETTORE is then left partly
                        ' filled.
                        VETTORE(j) = CByte(x)
                    Catch ex As Exception
                        SuperDebugPrint("catch: " & ex.Message)
                        rc = False
                        GoTo fine
                    End Try
                End If
            Next
        Next
        ' With no values found the result is False, and VETTORE keeps its oversized zero-filled
        ' allocation.
        If j >= 0 Then
            ReDim Preserve VETTORE(j)
            rc = True
        End If
fine:
        Return rc


    End Function

    ''' <summary>
    ''' converte calibrationBuffer in base 0 array contenuto in HybridData
    ''' </summary>
    ''' <param name="readableOriginalCalibrationBuffer">source</param>
    ''' <param name="calibrationFileExtension">estensione con punto iniziale</param>
    ''' <param name="CalibrationHybridData">destination</param>
    ''' <returns></returns>
    ''' <remarks>20181022</remarks>
    Public Function ConvertiTabellaInBinarioBase0ContenutoInHybridData(readableOriginalCalibrationBuffer As Byte(), calibrationFileExtension As String, ByRef CalibrationHybridData As HybridData) As Boolean
        Dim VETTORE() As Byte = New Byte() {}

        ' The match is exact and case-sensitive, so the extension must be upper case with its
        ' leading dot.
        Select Case calibrationFileExtension
            Case ".TABX", ".LRNX", ".ECFX"

                Try
                    Dim MemoryStream As New System.IO.MemoryStream(readableOriginalCalibrationBuffer)
                    MemoryStream.Flush()
                    MemoryStream.Position = 0
                    Dim mDoc As New XmlDocument()
                    ' With no resolver, the XML load does not fetch external DTDs or entities.
                    mDoc.XmlResolver = Nothing
                    Try
                        mDoc.Load(MemoryStream)
                        MemoryStream.Close()
                    Catch ex As Exception
                        MemoryStream.Close()
                        Return False


                    End Try
                    Dim DiskDatabase As New DataSet
                    Try
                        DiskDatabase.ReadXml(New XmlNodeReader(mDoc))
                    Catch ex As Exception
                        DiskDatabase = Nothing
                        Return False
                    End Try
                    ' The XML files carry the binary image as base64 in the Data column of the
                    ' first CDFA row. A missing table or row, or bad base64, lands in the outer
                    ' Catch and returns False.
                    Dim base64 As String = CStr(DiskDatabase.Tables("CDFA").Rows(0)("Data"))
                    VETTORE = Convert.FromBase64String(base64)
                    CalibrationHybridData = New HybridData(VETTORE)
                    Return True


                Catch ex As Exception


                    Return False

                End Try
            Case Else
                ' Any other extension is parsed as whitespace-separated decimal text.
                ' CalibrationHybridData is assigned only when conversion succeeds.
                If ConvertiTabellaInArrayBase0(readableOriginalCalibrationBuffer, VETTORE) Then
                    CalibrationHybridData = New HybridData(VETTORE)
                    Return True
                Else
                    Return False
                End If
        End Select

    End Function

    ''' <summary>
    ''' gets descriptor notes and default extension (without starting dot) by category, descriptor name and open db
    ''' </summary>
    ''' <param name="category"></param>
    ''' <param name="descriptorName"></param>
    ''' <param name="db"></param>
    ''' <param name="descriptorNotes"></param>
    ''' <param name="descCustomCalibrationExtension"></param>
    ''' <remarks>descCustomCalibrationExtension without starting dot (e.g. TAB)</remarks>
    Public Sub GetDescriptorNotesAndDefaultExtensionWithoutDotByCategoryDescriptorNameAndOpenDb(
    category As SoftwareCategory,
    descriptorName As String,
    db As DataSet,
    ByRef descriptorNotes As String,
    ByRef descCustomCalibrationExtension As String
    )
        ' Str puts a leading space before a non-negative number, which the filter syntax
        ' tolerates. An empty descriptorName matches any descriptor of the category.
        Dim categoryFilteredForSearch As String = "(Category = " & Str(category) & ")"
        If (descriptorName <> "") Then categoryFilteredForSearch &= " AND (ID ='" & descriptorName & "')"

        Dim DescriptorTable As DataTable = db.Tables("CalibrationTypes")

        Dim csType() As DataRow = DescriptorTable.Select(categoryFilteredForSearch)

        ' Only the first matching row is used. With no match, both ByRef outputs keep the caller's
        ' values.
        If csType.Length > 0 Then

            If (csType(0).Table.Columns.Contains("Notes")) Then
                descriptorNotes = CStr(csType(0).Item("Notes"))
            Else
                descriptorNotes = ""
            End If
            If (csType(0).Table.Columns.Contains("CustomDescriptorCalibrationExtension")) Then
                descCustomCalibrationExtension = CStr(csType(0).Item("CustomDescriptorCalibrationExtension"))
            Else
                descCustomCalibrationExtension = ""
            End If

            ' An empty custom extension falls back to the category default without a dot (TAB, LRN
            ' or ECF). Categories other than these three leave it empty.
            If descCustomCalibrationExtension = "" Then


                Select Case category
                    Case SoftwareCategory.Calibrations
                        descCustomCalibrationExtension = (".TAB").Trim("."c)
                    Case SoftwareCategory.Descriptors
                        descCustomCalibrationExtension = (".LRN").Trim("."c)
                    Case SoftwareCategory.Parameters
                        descCustomCalibrationExtension = (".ECF").Trim("."c)
                End Select
            End If


        End If
    End Sub

    ''' <summary>
    ''' Determines if Calibration Buffer is in ASCII format and can be considered as such.
    ''' </summary>
    ''' <param name="calibrationBuffer"></param>
    ''' <returns></returns>
    ''' <remarks>20180830 this check may be made with regular expressions on larger buffers</remarks>
    Public Function CalibrationASCIIFormatOrXML(calibrationBuffer As Byte(), calibrationFileNameExtension As String, calibrationExtensionWithStartingDot As String) As Boolean
        ' The descriptor's extension is normalised first. If it is one of the XML extensions, the
        ' answer is True without inspecting the buffer or the file's own extension.
        Dim extension As String = AddStartingDotToExtensionIfMissingAndConvertToUpperCase(calibrationExtensionWithStartingDot)
        Select Case extension
            Case ".TABX", ".LRNX", ".ECFX"
                ' per ora mi basta sapere che devo estrarre dal file .TABX, LRNX o ECFX il campo
                ' data che è in formato base64 , costruire un hybrid data
                Return True

            Case Else


                Dim calibrationFileExtensionsListAllowedForascii As New List(Of String)

                calibrationFileExtensionsListAllowedForascii.Add(".LRN")
                calibrationFileExtensionsListAllowedForascii.Add(".ECF")
                calibrationFileExtensionsListAllowedForascii.Add(".TAB")

                ' The descriptor's custom extension is accepted as well as the three standard
                ' ones. calibrationFileNameExtension is only upper-cased, so it must include the
                ' leading dot to match.
                If extension <> "" Then
                    calibrationFileExtensionsListAllowedForascii.Add(extension)
                End If

                If Not calibrationFileExtensionsListAllowedForascii.Contains(UCase(calibrationFileNameExtension)) Then
                    ' per ascii convertibile l'estensione deve essere standard o quella custom esplicata nel descrittore
                    Return False
                End If


                Dim cal As Byte() = calibrationBuffer

                Select Case cal.Length
                    Case 0
                        Return False
                    Case Else
                        ' deve contenere solo cifre, spazi, tabulazioni e a capo

                        Dim VETTORE As Byte()
                        Dim i As Integer
                        For i = 0 To cal.Length - 1
                            ' Only tab, LF, CR, space and the digits 0–9 are allowed. Any other
                            ' byte rules out text format straight away.
                            Select Case cal(i)
                                Case 9, 10, 13
                                Case 32
                                Case 48 To 57
                                Case Else
                                    Return False
                            End Select
                        Next
                        VETTORE = New Byte() {}
                        ' The byte check alone does not reject values over 255 or lines split only
                        ' by LF or tabs. The full parse used by the converter decides the final
                        ' answer.
                        If ConvertiTabellaInArrayBase0(calibrationBuffer, VETTORE) Then
                            Return True
                        Else
                            Return False
                        End If
                End Select


        End Select

    End Function


End Module
