' Converts a set of logged channels into a measurement folder made of a text header, a binary
' descriptor and one 16-bit data file per channel. TwoDConvertion asks the user for a destination
' through the event dialog. When sampling is variable, it resamples the data with NormalizeMatrix
' onto a uniform grid whose frequency is snapped to a fixed list. It then calls CreaFile2D, which
' writes the .HED text, the .LDF records and the .Axxx sample files. Each record structure
' serialises itself in ToByteArray at offsets computed by hand from Len. The language and menu
' sets given to the constructor feed every dialog.
Imports IxneLor.FormAndControlModule
Imports IxneLor.Dialogs
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Runtime.InteropServices


Public Class TwoDClass


    Public Const Channel_TIME As Integer = &H100
    Public Const Channel_EVENT As Integer = &H200
    Public Const Channel_DISTANCE As Integer = &H300

    Private Structure BytePair
        Public FirstByte As Byte
        Public SecondByte As Byte
    End Structure

    ''' <summary>
    ''' Set by TwoDConvertion from its argument and handed to the event dialog; nothing else in the
    ''' class reads it.
    ''' </summary>
    Private logFileName As String
    Private currentLanguageIndex As Integer
    ''' <summary>
    ''' Set to True while a message or input box is open; each wrapper restores the value it found,
    ''' so a nested call leaves an outer True in place.
    ''' </summary>
    Private dialogActive As Boolean
    Private appMenuSet As DataSet
    Private commonMenuSet As DataSet
    Private currentLanguage As String

    ''' <summary>
    ''' Returns False when the dialog is cancelled or normalisation fails. Otherwise it returns True
    ''' whether or not CreaFile2D succeeds; the confirmation box appears only after a successful
    ''' write, and a failed write shows its own error box instead.
    ''' </summary>
    Public Function TwoDConvertion(ByVal ownerform As Form, ByVal To2DLogfilename As String, ByVal Channels As DataTable, ByVal duration As Double, ByVal DataInizioParte As DateTime, ByVal IntestazioneMiaSessione As String, ByVal CanaleTempi() As Double, ByVal CoordinatePuntiCanale(,) As Double, ByVal VariableSamplingRate As Boolean) As Boolean

        logFileName = To2DLogfilename
        Dim dialogoEvento As New SelezionaEvento2(logFileName, currentLanguageIndex, currentLanguage, appMenuSet, commonMenuSet)
        If (dialogoEvento.ShowDialog(ownerform) = DialogResult.OK) Then
            Dim percorsofinale As String = dialogoEvento.percorsoUltimoEvento
            Dim nomeProposto As String = dialogoEvento.nomeProposto

            Dim CanaleTempiNormalizzato() As Double = {}
            Dim CanaliNormalizzati(-1, -1) As Double
            Dim frequenza As Double
            If VariableSamplingRate Then


                ' The first channel row supplies the record count and maximum rate for every
                ' channel, so Channels needs at least one row. Passing False as frequenzaLibera
                ' snaps the rate to the fixed list inside NormalizeMatrix.
                If NormalizeMatrix(Channels.Rows(0)("DataRecordCount"), duration, Channels.Rows(0)("MaximumSamplingRate"), False, frequenza, CanaleTempi, CanaleTempiNormalizzato, CoordinatePuntiCanale, CanaliNormalizzati) Then

                Else
                    Return False
                End If
            Else
                ' With a constant rate the arrays are reused as they are, and the frequency
                ' written to the files is the raw maximum rate of the first row, with no snapping.
                CanaliNormalizzati = CoordinatePuntiCanale
                CanaleTempiNormalizzato = CanaleTempi
                frequenza = Channels.Rows(0)("MaximumSamplingRate")
            End If

            If CreaFile2D(Channels, DataInizioParte, IntestazioneMiaSessione, nomeProposto, percorsofinale, frequenza, CanaleTempiNormalizzato, CanaliNormalizzati) Then
                Dim arg(-1) As String

                ' Message 1 is shown with an empty argument array through the wrapper, so
                ' dialogActive is set only while the box is open.
                Me.Filtered_Gestione_MsgBox(ownerform, appMenuSet, commonMenuSet, currentLanguage, MsgBoxStyle.ApplicationModal + MsgBoxStyle.OkOnly, 1, arg)
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Resamples canalioriginali, indexed (channel, sample), onto an even grid that starts at
    ''' canaleTempi(0) and has a step of 1/frequenza. An original sample that lies within half a
    ''' step of a grid point is copied to it. Grid points with no such sample are filled by linear
    ''' interpolation between the filled neighbours. Any bands passed in are snapped to the same
    ''' grid.
    ''' </summary>
    Public Function NormalizeMatrix(ByVal DataRecordCount As Integer, ByVal duration As Double, ByVal frequenzaMassima As Double, ByVal frequenzaLibera As Boolean, ByRef frequenza As Double, ByVal canaleTempi() As Double, ByRef canaleTempiNormalizzato() As Double, ByVal canalioriginali(,) As Double, ByRef canaliNormalizzati(,) As Double, Optional ByRef bandeChart As List(Of BandaType) = Nothing, Optional ByRef bandeNavigatorChart As List(Of BandaType) = Nothing) As Boolean
        Dim numeroDatarecords = DataRecordCount
        ' A zero duration returns False before any ByRef output is touched.
        If duration = 0 Then Return False

        'calcolo la durata media delle patte, basandomi sull'assunzione che questi canali abbiano condiviso lo stesso clok
        Dim durataMedia As Double
        ' The record count only gates the work here: it must be positive, and it is not used
        ' afterwards.
        If (numeroDatarecords > 0) Then
            frequenza = frequenzaMassima
        Else
            Return False
        End If

        If Not frequenzaLibera Then
            ' The allowed rates are 1.5625, 3.125, 6.25, 12.5, 25, 50, 100 and 200 Hz, stored from
            ' smallest to largest.
            Dim valoriPossibili(7) As Double
            valoriPossibili(0) = 1000 / 640
            valoriPossibili(1) = 1000 / 320
            valoriPossibili(2) = 1000 / 160
            valoriPossibili(3) = 1000 / 80
            valoriPossibili(4) = 1000 / 40
            valoriPossibili(5) = 1000 / 20
            valoriPossibili(6) = 1000 / 10
            valoriPossibili(7) = 1000 / 5
            Dim listaValoriPossibili As String = ""
            ' The list is built from the last element down, so the string runs from 200 to 1.5625.
            ' ApproxFrequency depends on this descending order. Every value is followed by "; ",
            ' which gives RegExpTest a separator after the last one as well.
            For ii = valoriPossibili.Length - 1 To 0 Step -1
                listaValoriPossibili = listaValoriPossibili & LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(valoriPossibili(ii), 4, ".") & "; "
            Next
            listaValoriPossibili = listaValoriPossibili.Trim
            ' Replaces the maximum rate with the smallest listed value that is not below it. For
            ' example, 100 stays 100 and 120 becomes 200.
            frequenza = Me.ApproxFrequency(frequenza, listaValoriPossibili)
        Else
            ' The period in whole milliseconds is rounded by the Integer conversion. For example,
            ' 300 Hz gives 3.33, which becomes 3 ms and then 333.33 Hz, so the grid step is always
            ' a whole number of milliseconds.
            Dim periodo As Integer = 1000 / frequenzaMassima
            frequenza = 1000 / periodo
        End If

        durataMedia = 1 / frequenza
        ' The half-step tolerance used to match original samples to grid points. At 100 Hz the
        ' step is 0.01 and the tolerance is 0.005.
        Dim soglia As Double = 1 / (frequenza * 2)

        'calcolo il numero di patte nella matrice normalizzata
        Dim t0 As Double
        Dim numeroPatte As Integer
        ' CInt rounds, so the count can overshoot the duration, and the loop below removes points
        ' until the last one fits. For example, a duration of 1.006 at a 0.01 step gives 101 + 1 =
        ' 102 points with t0 = 1.01. One point is then removed, which leaves 101 points and t0 =
        ' 1.00.
        numeroPatte = CInt(duration / durataMedia) + 1

        t0 = durataMedia * (numeroPatte - 1)

        While t0 > duration
            numeroPatte = numeroPatte - 1
            t0 = durataMedia * (numeroPatte - 1)

        End While

        ReDim canaleTempiNormalizzato(numeroPatte - 1)
        ' The channel dimension keeps the input size; ReDim zeroes every value, and grid columns
        ' the fill loop never reaches keep that zero.
        ReDim canaliNormalizzati(UBound(canalioriginali, 1), numeroPatte - 1)

        'costruisco la griglia ideale su cui riportare ad interpolazione lineare i dati dei canali
        Dim startTempi As Double
        ' The grid is anchored at the first original time, so canaleTempi must not be empty and is
        ' assumed to be in ascending order.
        startTempi = canaleTempi(0)
        Dim i As Integer
        For i = 0 To numeroPatte - 1 Step 1
            canaleTempiNormalizzato(i) = startTempi + durataMedia * i
        Next


        'dopo aver costruito la griglia normalizzata le Bande che lavorano nel Chart(EditLine) con 
        'valori "on event" bisogna ricondurli ai valori patta della time-line normalizzata
        If bandeChart IsNot Nothing Then
            For i = 0 To bandeChart.Count - 1 Step 1
                Dim bandaCorrente As BandaType = bandeChart(i)
                ' Each band end is rounded to the nearest grid point counted from startTempi, then
                ' clamped to the last grid time; values below startTempi are not clamped. With
                ' start 0 and a step of 0.01, a StartValue of 0.0237 gives Round(2.37) = 2, which
                ' is 0.02. BandaType is a structure, so the copy has to be stored back into the
                ' list.
                bandaCorrente.StartValue = startTempi + Math.Round((bandaCorrente.StartValue - startTempi) / durataMedia) * durataMedia
                If bandaCorrente.StartValue > startTempi + t0 Then bandaCorrente.StartValue = startTempi + t0
                bandaCorrente.EndValue = startTempi + Math.Round((bandaCorrente.EndValue - startTempi) / durataMedia) * durataMedia
                If bandaCorrente.EndValue > startTempi + t0 Then bandaCorrente.EndValue = startTempi + t0
                bandeChart(i) = bandaCorrente
            Next
        End If
        If bandeNavigatorChart IsNot Nothing Then
            For i = 0 To bandeNavigatorChart.Count - 1 Step 1
                Dim bandaCorrente As BandaType = bandeNavigatorChart(i)
                bandaCorrente.StartValue = startTempi + Math.Round((bandaCorrente.StartValue - startTempi) / durataMedia) * durataMedia
                If bandaCorrente.StartValue > startTempi + t0 Then bandaCorrente.StartValue = startTempi + t0
                bandaCorrente.EndValue = startTempi + Math.Round((bandaCorrente.EndValue - startTempi) / durataMedia) * durataMedia
                If bandaCorrente.EndValue > startTempi + t0 Then bandaCorrente.EndValue = startTempi + t0
                bandeNavigatorChart(i) = bandaCorrente
            Next
        End If

        For i = 0 To UBound(canalioriginali, 1) Step 1
            ' Both time lines start at canaleTempi(0), so the first column is copied with no
            ' matching test.
            canaliNormalizzati(i, 0) = canalioriginali(i, 0)
        Next

        Dim j As Integer
        Dim k As Integer = 0
        Dim kk As Integer
        Dim i0 As Integer
        Dim startIntepolazione As Boolean = False
        Dim ingsi, ingp1, c, m As Double
        ' i points to the next original sample and j to the grid point; k holds the first grid
        ' index of a run of unmatched points, and startIntepolazione says a run is open.
        i = k + 1
        For j = k + 1 To UBound(canaleTempiNormalizzato) Step 1
            ' A match means the original time lies in [grid − tolerance − 0.00001, grid +
            ' tolerance). i moves forward only on a match, so each original sample fills at most
            ' one grid point.
            If canaleTempi(i) < canaleTempiNormalizzato(j) + soglia And canaleTempiNormalizzato(j) - soglia <= canaleTempi(i) + 0.00001 Then
                For i0 = 0 To UBound(canalioriginali, 1) Step 1
                    canaliNormalizzati(i0, j) = canalioriginali(i0, i)
                Next
                ' A match closes the open run, and points k to j−1 are placed on the line through
                ' grid point k−1 and j. For example, with 10 at t=0.01 and 16 at t=0.04, the slope
                ' b is 200 and the intercept a is 8, so t=0.02 gives 12 and t=0.03 gives 14.
                If startIntepolazione = True Then
                    startIntepolazione = False
                    For kk = k To j - 1
                        For i0 = 0 To UBound(canalioriginali, 1) Step 1
                            ingp1 = canaleTempiNormalizzato(j)
                            ingsi = canaleTempiNormalizzato(k - 1)
                            c = canaliNormalizzati(i0, j)
                            m = canaliNormalizzati(i0, k - 1)
                            Dim b As Double = (c - m) / (ingp1 - ingsi)
                            Dim a As Double = m - ingsi * b
                            canaliNormalizzati(i0, kk) = b * canaleTempiNormalizzato(kk) + a
                        Next
                    Next
                End If
                ' i stops at the last original sample, so later matches keep comparing against it.
                If i + 1 <= UBound(canaleTempi) Then
                    i = i + 1
                End If
            Else
                ' Only the first unmatched point of a run sets k, so a run of several misses is
                ' interpolated in one pass when it closes.
                If startIntepolazione = False Then
                    k = j
                    startIntepolazione = True
                End If
            End If

            ' The fill stops at the grid point that equals the last original time, or lies within
            ' one step of it. An open run is then interpolated toward the last original sample at
            ' that sample's own time, and point j takes sample i. Grid columns after j stay at
            ' zero.
            If Math.Abs(canaleTempiNormalizzato(j) - canaleTempi(UBound(canaleTempi))) < 0.00001 Or canaleTempiNormalizzato(j) + durataMedia > canaleTempi(UBound(canaleTempi)) Then

                If startIntepolazione = True Then
                    startIntepolazione = False
                    For kk = k To j - 1
                        For i0 = 0 To UBound(canalioriginali, 1) Step 1
                            ingp1 = canaleTempi(UBound(canaleTempi))
                            ingsi = canaleTempiNormalizzato(k - 1)
                            c = canalioriginali(i0, UBound(canaleTempi))
                            m = canaliNormalizzati(i0, k - 1)
                            Dim b As Double = (c - m) / (ingp1 - ingsi)
                            Dim a As Double = m - ingsi * b
                            canaliNormalizzati(i0, kk) = b * canaleTempiNormalizzato(kk) + a
                        Next
                    Next

                    For i0 = 0 To UBound(canalioriginali, 1) Step 1
                        canaliNormalizzati(i0, j) = canalioriginali(i0, i)
                    Next
                End If
                Exit For
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Splits the descending list with RegExpTest and scans it until it finds the first value below
    ''' freq, then returns the entry just before that one.
    ''' </summary>
    Public Function ApproxFrequency(ByRef freq As Double, ByRef possibiliValori As String) As Double
        Dim vet() As String = {}
        RegExpTest("[0-9\. ]*", ";", possibiliValori, vet)
        Dim y As Integer
        For y = LBound(vet) To UBound(vet)
            If Val(vet(y)) - freq < 0 Then
                Exit For
            End If
        Next
        ' Example: freq 80 stops at 50 and returns 100. A freq below every value returns the last,
        ' smallest one. A freq above the first value leaves y at 0 and returns the first, largest one.
        Return Val(vet(Math.Max(y - 1, LBound(vet))))
    End Function

    ''' <summary>
    ''' Builds the regular expression patrn followed by separator, and stores one trimmed element
    ''' per match in Vettore, growing it by one each time. Text after the last separator is not
    ''' matched: "200; 100; 50" yields only "200" and "100". With no match, Vettore is left
    ''' unchanged. An exception is swallowed, which keeps the elements found so far.
    ''' </summary>
    Public Sub RegExpTest(ByRef patrn As String, ByRef separator As String, ByRef strng As String, ByRef Vettore() As String, Optional ByRef removeOnlyOutsideSpaces As Boolean = False)
        Dim regEx As Regex
        Dim i As Integer
        Try
            regEx = New Regex(patrn + separator, RegexOptions.IgnoreCase)
            i = -1
            For Each match As System.Text.RegularExpressions.Match In regEx.Matches(strng)
                i += 1
                ReDim Preserve Vettore(i)
                If removeOnlyOutsideSpaces = False Then
                    ' ReplaceText treats the separator as a pattern, so a separator with regex
                    ' metacharacters removes whatever it matches, not the literal text.
                    Vettore(i) = Trim(ReplaceText(separator, "", match.Value))
                Else
                    Vettore(i) = Trim(match.Value)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' vecchia is a case-insensitive regular expression, not plain text, and every match in stringa
    ''' is replaced.
    ''' </summary>
    Public Function ReplaceText(ByVal vecchia As String, ByVal nuova As String, ByVal stringa As String) As String
        Dim myRegEx As Regex
        Dim myStr As String

        myRegEx = New Regex(vecchia, RegexOptions.IgnoreCase)
        myStr = myRegEx.Replace(stringa, nuova)
        Return myStr
    End Function

    ''' <summary>
    ''' A 24-byte record base: size at offset 0, ID at offset 4 and a 16-character name at offset 8.
    ''' The name is cut or padded with spaces to 16 characters and encoded as UTF-8. It has to be
    ''' ASCII so that the 16 characters encode to exactly 16 bytes; a longer encoding runs past the
    ''' result array and CopyTo throws.
    ''' </summary>
    Public Structure THeaderBase
        Public size As Integer
        Public ID As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)>
        <VBFixedString(16)>
        Public Name() As Char

        Public Function ToByteArray() As Byte()
            Dim result(Len(size) + Len(ID) + 16 - 1) As Byte

            Dim byteArray(Len(size) - 1) As Byte
            byteArray = BitConverter.GetBytes(size)
            byteArray.CopyTo(result, 0)
            byteArray = BitConverter.GetBytes(ID)
            byteArray.CopyTo(result, Len(size))
            byteArray = New Byte(15) {}
            Dim stringa As New String(Name)
            If stringa.Length > 16 Then
                stringa = stringa.Substring(0, 16)
            End If
            stringa = stringa.PadRight(16, " ")
            StrToByteArray(stringa).CopyTo(result, Len(size) + Len(ID))
            Return result
        End Function

        Public Function StructureSize() As Integer
            Return (Len(size) + Len(ID) + 16)
        End Function

        Public Function StrToByteArray(ByVal str As String) As Byte()
            Return System.Text.Encoding.UTF8.GetBytes(str)
        End Function
    End Structure

    ''' <summary>
    ''' The 64-byte file header: a 24-byte base, the 8-byte date at 24, Parola at 32 and Infoblock
    ''' at 48, each of the two strings being 16 space-padded ASCII characters. CreaFile2D writes 64
    ''' into BASE.size to match.
    ''' </summary>
    Public Structure THeader
        Public BASE As THeaderBase
        Public CreationDate As Double
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)>
        <VBFixedString(16)>
        Public Parola() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)>
        <VBFixedString(16)>
        Public Infoblock() As Char

        Public Function ToByteArray() As Byte()
            Dim result(BASE.StructureSize + Len(CreationDate) + 16 + 16 - 1) As Byte

            Dim byteArray(BASE.StructureSize - 1) As Byte
            byteArray = BASE.ToByteArray
            byteArray.CopyTo(result, 0)

            byteArray = BitConverter.GetBytes(CreationDate)
            byteArray.CopyTo(result, BASE.StructureSize)

            byteArray = New Byte(15) {}
            Dim stringa As New String(Parola)
            If stringa.Length > 16 Then
                stringa = stringa.Substring(0, 16)
            End If
            stringa = stringa.PadRight(16, " ")
            StrToByteArray(stringa).CopyTo(result, BASE.StructureSize + Len(CreationDate))
            byteArray = New Byte(15) {}
            stringa = New String(Infoblock)
            If stringa.Length > 16 Then
                stringa = stringa.Substring(0, 16)
            End If
            stringa = stringa.PadRight(16, " ")
            StrToByteArray(stringa).CopyTo(result, BASE.StructureSize + Len(CreationDate) + 16)

            Return result
        End Function

        Public Function StructureSize() As Integer
            Return BASE.StructureSize + Len(CreationDate) + 16 + 16
        End Function

        Public Function StrToByteArray(ByVal str As String) As Byte()
            Return System.Text.Encoding.UTF8.GetBytes(str)
        End Function
    End Structure


    ''' <summary>
    ''' A 32-byte descriptor: a 24-byte base, then Items (2 bytes) at 24, ItemSize (4 bytes) at 26
    ''' and Subitems (2 bytes) at 30. CreaFile2D writes the Subitems sizes as 4-byte integers
    ''' straight after it.
    ''' </summary>
    Public Structure TDescription
        Public BASE As THeaderBase
        Public Items As Short
        Public ItemSize As Integer
        Public Subitems As Short

        Public Function ToByteArray() As Byte()
            Dim result(BASE.StructureSize + Len(Items) + Len(ItemSize) + Len(Subitems) - 1) As Byte

            Dim byteArray(BASE.StructureSize - 1) As Byte
            byteArray = BASE.ToByteArray
            byteArray.CopyTo(result, 0)

            byteArray = BitConverter.GetBytes(Items)
            byteArray.CopyTo(result, BASE.StructureSize)

            byteArray = BitConverter.GetBytes(ItemSize)
            byteArray.CopyTo(result, BASE.StructureSize + Len(Items))

            byteArray = BitConverter.GetBytes(Subitems)
            byteArray.CopyTo(result, BASE.StructureSize + Len(Items) + Len(ItemSize))

            Return result

        End Function

        Public Function StructureSize() As Integer
            Return BASE.StructureSize + Len(Items) + Len(ItemSize) + Len(Subitems)
        End Function

    End Structure

    ''' <summary>
    ''' Writes into Data\&lt;percorsofinale&gt;\&lt;nomefilelog&gt;.MES under the application
    ''' folder. The files are the .HED text header, the .LDF binary descriptor and one .Axxx file
    ''' per channel, holding the samples in grid order. Column i of CanaliNormalizzati must be
    ''' channel i of the matrix, in the same order as the rows of Channels.
    ''' </summary>
    Public Function CreaFile2D(ByVal Channels As DataTable, ByVal DataInizioParte As DateTime, ByVal IntestazioneMiaSessione As String, ByVal nomefilelog As String, ByRef percorsofinale As String, ByVal frequenza As Double, ByVal CanaleTempiNormalizzato() As Double, ByVal CanaliNormalizzati(,) As Double) As Boolean
        Dim numeroColonne As Integer = Channels.Rows.Count
        Try
            Dim nomepeculiare As String
            Dim sPath As String
            Dim i As Integer
            nomepeculiare = nomefilelog
            ' A blank destination returns False before any folder is created.
            If Trim(percorsofinale) = "" Then Return False

            ' The .MES name is used as a folder, and DirectoryInfo.Create also builds any missing
            ' parent folders.
            sPath = My.Application.Info.DirectoryPath & "\Data\" & percorsofinale & "\" & nomepeculiare & ".MES"
            Dim di As DirectoryInfo = New DirectoryInfo(sPath)
            If di.Exists = False Then
                di.Create()
            End If

            Dim nomeMatrice As String = sPath & "\" & nomepeculiare & ".HED"

            Dim filenum As Integer = FreeFile()
            ' FreeFile and FileOpen in Output mode truncate an existing .HED file; the Finally
            ' block releases the file number even if a line fails to print.
            FileOpen(filenum, nomeMatrice, OpenMode.Output)
            Try
            '[DOWNLOAD]
            '        Basic samplingrate = 100.0000 [Hz]
            '        Date = 01.12.14
            '        Time = 14:24:20.82
            '        ECUInfo = Steuergeräteliste
            'LoggerRuns = Keine Steuergeräte gefunden!
            '[CHANNELS]
            '        D001=Throttle valve angle [%]  100 [Hz]
            '        D002=Manifold air pressure [mbar]  100 [Hz]
            '        D003=Engine speed [rpm]  1000 [Hz]

            '        [Comment]
            '        0=>01.12.14

            PrintLine(filenum, "[DOWNLOAD]")
            ' Str$ always uses a period as decimal separator and adds a leading space for positive
            ' numbers, which Trim removes; 100 Hz is written as "100".
            PrintLine(filenum, "Basic samplingrate = " + Trim(Str$(frequenza)) + " [Hz]")
            ' The date is written as dd.MM.yy, for example 7 March 2015 as "07.03.15". The time
            ' line is the constant "00:00h" and does not come from DataInizioParte.
            PrintLine(filenum, "Date = " + Format(Day(DataInizioParte), "00") + "." + Format(Month(DataInizioParte), "00") + "." + Right(CStr(Year(DataInizioParte)), 2))
            PrintLine(filenum, "Time = " + "00:00" + "h")
            PrintLine(filenum, "ECUInfo = " + "ELVENO-ECU's")
            PrintLine(filenum, "LoggerRuns = " + "")
            PrintLine(filenum, "")
            PrintLine(filenum, "[CHANNELS]")
            For i = 0 To numeroColonne - 1 Step 1
                Dim ccc As String = DesNormalizzaNomeC(CStr(Channels.Rows(i).Item("Name"))).Trim
                Dim cc As String = CStr(Channels.Rows(i).Item("Unit")).Trim
                ' One line per channel in the form D<number>=<name> [<unit>]  <freq> [Hz]. The
                ' number comes from Posizionecanale, so the first channel is D2. The name goes
                ' through the same cleaning as in the .LDF record.
                PrintLine(filenum, "D" + Trim(Str$(Me.Posizionecanale(i))) & "=" & ccc & " [" & cc & "]" & "  " & Trim(Str$(frequenza)) & " [Hz]")
            Next
            PrintLine(filenum, "")
            PrintLine(filenum, "[Comment]")
            Dim testo() As String = {}
            testo = Split(IntestazioneMiaSessione, vbCrLf)
            Dim linea As String
            ' The last element of the split is not written. For a header that ends with CRLF, that
            ' element is the empty piece after the final line break.
            For i = LBound(testo) To UBound(testo) - 1 Step 1
                If Not testo(i) Is Nothing Then
                    linea = testo(i).Trim
                Else
                    linea = ""
                End If
                ' Lines are numbered from 0, for example "0=first line"; LTrim removes the space
                ' that Str$ puts in front of the number.
                PrintLine(filenum, LTrim(Str$(i) & "=" & linea))
            Next

            Finally
                FileClose(filenum)
            End Try


            Dim MiaTestata As THeader
            ' 64 is THeader.StructureSize, the number of bytes ToByteArray writes for this record.
            MiaTestata.BASE.size = 64
            MiaTestata.BASE.ID = &H64
            MiaTestata.BASE.Name = "2D".ToCharArray()
            MiaTestata.CreationDate = 0
            MiaTestata.Parola = "".ToCharArray()
            MiaTestata.Infoblock = "ELVENO".ToCharArray()

            Dim MiaDescrizione As TDescription
            ' 72 is the 32-byte descriptor plus the ten 4-byte size entries that follow it, 32 +
            ' 40.
            MiaDescrizione.BASE.size = 72
            MiaDescrizione.BASE.ID = &H100
            MiaDescrizione.BASE.Name = "Channels".ToCharArray()
            MiaDescrizione.Items = numeroColonne
            MiaDescrizione.Subitems = 10
            ' Entries 1 to 10 are used and entry 0 is left out. In order, they give the widths of
            ' the fields Tchannel.ToByteArray writes: 24, 2, 8, 32, 4, 4, 4, 4, 8 and 16. Len(4)
            ' and the Len of the Integer fields each give 4.
            Dim sizes(MiaDescrizione.Subitems) As Integer
            sizes(1) = (6 * 4)
            sizes(2) = 2
            sizes(3) = 8
            sizes(4) = 32
            sizes(5) = Len(4)
            sizes(6) = Len(MiaTestata.BASE.ID)
            sizes(7) = Len(MiaTestata.BASE.size)
            sizes(8) = Len(MiaTestata.BASE.ID)
            sizes(9) = 8
            sizes(10) = 16

            ' The sum is 106, equal to Tchannel.StructureSize, so each channel record in the .LDF
            ' file has the length declared here.
            MiaDescrizione.ItemSize = 0
            For i = 1 To MiaDescrizione.Subitems
                MiaDescrizione.ItemSize += sizes(i)
            Next

            Dim nomematrice0 As String = sPath & "\" & nomepeculiare & ".LDF"
            ' The .LDF layout is a 64-byte header, a 32-byte descriptor, 40 bytes of sizes and
            ' then 106 bytes per channel. For three channels that is 136 + 318 = 454 bytes.
            ' FileMode.Create replaces an existing file.
            Dim myFileStream0 As New IO.FileStream(nomematrice0, FileMode.Create)
            Dim bites(MiaTestata.StructureSize - 1) As Byte

            bites = MiaTestata.ToByteArray
            myFileStream0.Write(bites, 0, bites.Length)

            ReDim bites(MiaDescrizione.StructureSize - 1)
            bites = MiaDescrizione.ToByteArray
            myFileStream0.Write(bites, 0, bites.Length)

            For i = 1 To MiaDescrizione.Subitems
                ReDim bites(Len(sizes(i)) - 1)
                bites = BitConverter.GetBytes(sizes(i))
                myFileStream0.Write(bites, 0, bites.Length)
            Next

            Dim scala As TCalibration
            Try
            For i = 0 To numeroColonne - 1 Step 1
                Dim Channel As Tchannel
                Channel.BASE.size = MiaDescrizione.ItemSize
                Channel.BASE.ID = &H100
                Channel.BASE.Name = Me.DesNormalizzaNomeC(CStr(Channels.Rows(i).Item("Name"))).Trim.ToCharArray()
                Channel.ChannelNr = Me.Posizionecanale(i)
                Channel.dimension = CStr(Channels.Rows(i).Item("Unit")).Trim.ToCharArray()
                'qui bisogna valorizzare la scala
                Me.EstraiScala(Channels.Rows(i), scala)
                Channel.Calibration = scala
                ' Sampling is a Single, so the Double frequency is narrowed when it is stored.
                Channel.Sampling = frequenza
                ' A storage size of 2, type "U" and a resolution of 16 describe the unsigned
                ' 16-bit words that IngtobinU2 produces for the data files.
                Channel.Storage = 2
                Channel.StorageType = "U".ToCharArray()
                Channel.Resolution = 16
                ' The extension is "A" followed by the last three hex digits of the channel
                ' number. Channel 0 becomes "A002" and channel 9 becomes "A00B", the same suffix
                ' used for the data file names below.
                Channel.Extension = ("A" & Right("000" & Hex(Me.Posizionecanale(i)), 3)).ToCharArray()
                Channel.SensorName = "".ToCharArray()
                ReDim bites(Channel.StructureSize - 1)
                bites = Channel.ToByteArray
                myFileStream0.Write(bites, 0, bites.Length)
            Next
            Finally
                myFileStream0.Close()
            End Try

            'Qui bisogna filare in parallelo il valore in long dei vari
            'canali su altrettanti file binari aperti
            'nei quali andranno memorizzati con un elemento del file che
            'corrisponderà a un sample di quel canale

            Dim wordBuffers() As WordBuffer
            Dim myFileName() As String
            Dim myFileOffset() As Integer
            ReDim myFileName(numeroColonne - 1)
            ReDim myFileOffset(numeroColonne - 1)
            ReDim wordBuffers(numeroColonne - 1)

            For i = 0 To numeroColonne - 1 Step 1
                ' Each channel gets its own file name and a buffer of 10000 words that grows by
                ' 10000 words at a time.
                myFileName(i) = sPath & "\" & nomepeculiare & ".A" & Right("000" & Hex(Me.Posizionecanale(i)), 3)
                myFileOffset(i) = 0
                wordBuffers(i) = New WordBuffer(10000)
            Next

            'qui bisogna qui fukare i valori dell'onda normalizzata nei file binari dei canali

            Dim temposcala(numeroColonne - 1) As TCalibration

            ' The calibration is read once per channel before the sample loop, so each row lookup
            ' and signed conversion happens only once.
            For i = 0 To numeroColonne - 1 Step 1
                Me.EstraiScala(Channels.Rows(i), scala)
                'Faccio un array di scale per  evitare
                'accessi su db
                temposcala(i) = scala
            Next
            'ora processo tutti gli array(per ogni array)

            Dim eccezione As Exception

            ' Samples are handled in grid order, one per channel on each pass, so myFileOffset(i)
            ' ends equal to the grid length for every channel.
            For cpt01 = 0 To CanaleTempiNormalizzato.Length - 1 Step 1
                For i = 0 To numeroColonne - 1 Step 1
                    scala = temposcala(i)
                    Dim valinverso As UShort
                    ' If the conversion throws, the exception is kept in eccezione and a sample is
                    ' still written. valinverso has no initializer, so VB carries its value over
                    ' from the previous pass, which is zero on the very first one.
                    Try
                        valinverso = Me.IngtobinU2(CanaliNormalizzati(i, cpt01), scala.Gain1, scala.Offset1, scala.Gain2, scala.Offset2)
                    Catch ex As Exception
                        eccezione = ex
                    End Try
                    myFileOffset(i) = myFileOffset(i) + 1
                    wordBuffers(i).SetSample(myFileOffset(i) - 1, valinverso)
                Next
            Next

            For i = 0 To numeroColonne - 1 Step 1
                ' Each file holds count × 2 bytes in the machine's byte order and is written in
                ' one call, replacing any existing file.
                System.IO.File.WriteAllBytes(myFileName(i), wordBuffers(i).ToBytes(myFileOffset(i)))
            Next
            Return True

        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Inverts the scale ing = (bin·G1 + O1)/(bin·G2 + O2), which gives bin = (ing·O2 − O1)/(G1 −
    ''' ing·G2). For example, with G1 = 0.1, O1 = −10, G2 = 0 and O2 = 1, a value of 5 gives (5 +
    ''' 10)/0.1 = 150. A zero denominator returns 0. Results are clamped to 0–65535, and the return
    ''' converts with round-to-nearest, ties to even.
    ''' </summary>
    Public Function IngtobinU2(ByVal ing As Double, ByVal G1 As Double, ByVal O1 As Double, ByVal G2 As Double, ByVal O2 As Double) As UShort
        Dim Denominatore As Double
        Denominatore = G1 - ing * G2
        If Denominatore = 0 Then Return 0
        Dim bin As Double = (ing * O2 - O1) / Denominatore
        If bin > UShort.MaxValue Then
            Return UShort.MaxValue
        ElseIf bin < 0 Then
            Return 0
        End If
        Return bin
    End Function


    ''' <summary>
    ''' A growable array of unsigned 16-bit samples that can be written at any index and then dumped
    ''' as raw bytes.
    ''' </summary>
    Private Class WordBuffer

        Private buffer() As UShort

        Private upperIndex As Integer

        Private growStep As Integer

        ''' <summary>
        ''' vect starts as the same array, but ReDim Preserve allocates a new one, so the stored
        ''' buffer is unchanged. The first count samples are copied into count × 2 bytes, and a
        ''' count of 0 gives an empty array.
        ''' </summary>
        Public Function ToBytes(ByVal count As Integer) As Byte()

            Dim vect() As UShort
            vect = buffer

            ReDim Preserve vect(count - 1)

            Dim bites(-1) As Byte

            ReDim bites(0 To count * 2 - 1)
            System.Buffer.BlockCopy(vect, 0, bites, 0, count * 2)

            Return bites
        End Function


        Public Function GetSample(ByVal index As Integer) As UShort
            Return buffer(index)
        End Function

        ''' <summary>
        ''' The buffer grows by growStep until it reaches the index. For example, with 10000 slots,
        ''' index 10000 grows it to 20000 slots (upper index 19999). Indexes in between that are
        ''' never set stay zero.
        ''' </summary>
        Public Sub SetSample(ByVal index As Integer, ByVal value As UShort)
            While index > upperIndex
                ReDim Preserve buffer(0 To upperIndex + growStep)
                upperIndex = buffer.Length - 1
            End While
            buffer(index) = value
        End Sub

        ''' <summary>
        ''' A zero size is raised to 1 so that growStep is never zero and the loop in SetSample
        ''' always ends.
        ''' </summary>
        Public Sub New(Optional ByVal initialSize As Integer = 1000)

            If initialSize = 0 Then

                initialSize = 1
            End If
            growStep = initialSize
            ReDim buffer(0 To initialSize - 1)
            upperIndex = buffer.Length - 1
        End Sub
    End Class

    ''' <summary>
    ''' Maps a zero-based row index to the channel number used in the D lines, in ChannelNr, in the
    ''' extension and in the data file names; row 0 is channel 2.
    ''' </summary>
    Public Function Posizionecanale(ByVal indice As Integer) As Integer
        'Gestiamo per il momento così in seguito si puo' sviluppare oculatamente
        Posizionecanale = indice + 2
    End Function

    ''' <summary>
    ''' Four Doubles serialised in declaration order, 32 bytes in all, with each field's offset
    ''' being the sum of the Len of the fields before it.
    ''' </summary>
    Public Structure TCalibration
        Public Gain1 As Double
        Public Offset1 As Double
        Public Gain2 As Double
        Public Offset2 As Double

        Public Function ToByteArray() As Byte()
            Dim result(Len(Gain1) + Len(Offset1) + Len(Gain2) + Len(Offset2) - 1) As Byte
            Dim byteArray(Len(Gain1) - 1) As Byte
            byteArray = BitConverter.GetBytes(Gain1)
            byteArray.CopyTo(result, 0)
            byteArray = BitConverter.GetBytes(Offset1)
            byteArray.CopyTo(result, Len(Gain1))
            byteArray = BitConverter.GetBytes(Gain2)
            byteArray.CopyTo(result, Len(Gain1) + Len(Offset1))
            byteArray = BitConverter.GetBytes(Offset2)
            byteArray.CopyTo(result, Len(Gain1) + Len(Offset1) + Len(Gain2))
            Return result
        End Function

        Public Function StructureSize() As Integer
            Return (Len(Gain1) + Len(Offset1) + Len(Gain2) + Len(Offset2))
        End Function

    End Structure

    ''' <summary>
    ''' Reads the G1, O1, G2 and O2 columns of the row. When the Signed column is true, the scale is
    ''' rewritten so that unsigned 16-bit raw values give the same readings as the signed ones.
    ''' </summary>
    Public Sub EstraiScala(ByVal valoriScala As DataRow, ByRef Calibration As TCalibration)
        Calibration.Gain1 = valoriScala("G1")
        Calibration.Offset1 = valoriScala("O1")
        Calibration.Gain2 = valoriScala("G2")
        Calibration.Offset2 = valoriScala("O2")
        ' vedo se la scala è unsigned oppure è signed, se è signed qui la converto in scala equivalente
        If valoriScala("Signed") Then
            Correggi_scala_comp2(Calibration.Gain1, Calibration.Offset1, Calibration.Gain2, Calibration.Offset2, 2)
        End If

    End Sub

    Public Sub Correggi_scala_comp2(ByRef G1 As Double, ByRef O1 As Double, ByRef G2 As Double, ByRef O2 As Double, ByRef bytes As Byte)
        'corregge le componenti della scala
        'funzionante solo per valori di bytes pari a 1 e 2
        Dim max As UInteger
        Dim nuovospan As Integer
        Dim ing0, ingspan As Double
        ' With bytes = 2, max is 65536 and nuovospan is 32768. The signed end values −32768 and
        ' 32767 are converted with the old scale and become the new end points for 0 and 65535.
        max = 256 ^ bytes
        nuovospan = max / 2 ^ 1
        ing0 = Bintoing_edit_long(0 - nuovospan, G1, O1, G2, O2)
        ingspan = (Bintoing_edit_long(nuovospan - 1, G1, O1, G2, O2) - ing0) / (max - 1)
        ' The new scale is linear (G2 = 0, O2 = 1), so ing = bin·ingspan + ing0. For example, a
        ' signed scale of G1 = 0.01 and O1 = 0 gives ing0 = −327.68 and ingspan = 655.35/65535 =
        ' 0.01. Only the end points are kept, so a scale with a nonzero G2 becomes a straight line
        ' between them.
        G1 = ingspan
        O1 = ing0
        G2 = 0
        O2 = 1
    End Sub

    ''' <summary>
    ''' Computes (valorebin·num1 + num2)/(valorebin·den1 + den2). When the denominator is zero, it
    ''' returns 65535 with the sign of the numerator, or 0 if the numerator is also zero.
    ''' </summary>
    Public Function Bintoing_edit_long(ByVal valorebin As Integer, ByVal num1 As Double, ByVal num2 As Double, ByVal den1 As Double, ByVal den2 As Double) As Double

        If (valorebin * den1) + den2 = 0 Then
            Return (256 ^ 2 - 1) * Math.Sign((valorebin * num1) + num2)
        Else
            Return ((valorebin * num1) + num2) / ((valorebin * den1) + den2)
        End If
    End Function

    ''' <summary>
    ''' The 106-byte channel record. Its offsets are base 0, ChannelNr 24, dimension 26, calibration
    ''' 34, Sampling 66, Storage 70, StorageType 74, Resolution 78, Extension 82 and SensorName 90.
    ''' Each string field is cut or padded with spaces to its fixed width. It has to be ASCII so
    ''' that its UTF-8 bytes fit that width exactly.
    ''' </summary>
    Public Structure Tchannel
        Public BASE As THeaderBase
        Public ChannelNr As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)>
        <VBFixedString(8)>
        Public dimension() As Char
        Public Calibration As TCalibration
        Public Sampling As Single
        Public Storage As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)>
        <VBFixedString(4)>
        Public StorageType() As Char
        Public Resolution As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=8)>
        <VBFixedString(8)>
        Public Extension() As Char
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)>
        <VBFixedString(16)>
        Public SensorName() As Char

        Public Function ToByteArray() As Byte()

            Dim result(BASE.StructureSize + Len(ChannelNr) + 8 + Calibration.StructureSize + Len(Sampling) + Len(Storage) + 4 + Len(Resolution) + 8 + 16 - 1) As Byte
            Dim byteArray(BASE.StructureSize - 1) As Byte
            'cerco di trasformare tutta l'area dati base in un insieme omogeneo di dati(array di bytes)
            byteArray = BASE.ToByteArray
            'adesso copio questo nuovo array omogeneo nella corrispondente area più grande,
            'quella finale, copiandolo all'indirizzo corretto.
            byteArray.CopyTo(result, 0)

            byteArray = BitConverter.GetBytes(ChannelNr)
            byteArray.CopyTo(result, BASE.StructureSize)

            'adesso metto una stringa che si chiama dimension da 8 caratteri nel mio array binario
            byteArray = New Byte(7) {}
            Dim stringa As New String(dimension)
            If stringa.Length > 8 Then
                stringa = stringa.Substring(0, 8)
            End If
            stringa = stringa.PadRight(8, " ")
            StrToByteArray(stringa).CopyTo(result, BASE.StructureSize + Len(ChannelNr))

            byteArray = Calibration.ToByteArray
            byteArray.CopyTo(result, BASE.StructureSize + Len(ChannelNr) + 8)


            byteArray = BitConverter.GetBytes(Sampling)
            byteArray.CopyTo(result, BASE.StructureSize + Len(ChannelNr) + 8 + Calibration.StructureSize)

            byteArray = BitConverter.GetBytes(Storage)
            byteArray.CopyTo(result, BASE.StructureSize + Len(ChannelNr) + 8 + Calibration.StructureSize + Len(Sampling))



            byteArray = New Byte(3) {}
            stringa = New String(StorageType)
            If stringa.Length > 4 Then
                stringa = stringa.Substring(0, 4)
            End If
            stringa = stringa.PadRight(4, " ")
            StrToByteArray(stringa).CopyTo(result, BASE.StructureSize + Len(ChannelNr) + 8 + Calibration.StructureSize + Len(Sampling) + Len(Storage))

            byteArray = BitConverter.GetBytes(Resolution)
            byteArray.CopyTo(result, BASE.StructureSize + Len(ChannelNr) + 8 + Calibration.StructureSize + Len(Sampling) + Len(Storage) + 4)

            byteArray = New Byte(7) {}
            stringa = New String(Extension)
            If stringa.Length > 8 Then
                stringa = stringa.Substring(0, 8)
            End If
            stringa = stringa.PadRight(8, " ")
            StrToByteArray(stringa).CopyTo(result, BASE.StructureSize + Len(ChannelNr) + 8 + Calibration.StructureSize + Len(Sampling) + Len(Storage) + 4 + Len(Resolution))

            byteArray = New Byte(15) {}
            stringa = New String(SensorName)
            If stringa.Length > 16 Then
                stringa = stringa.Substring(0, 16)
            End If
            stringa = stringa.PadRight(16, " ")
            StrToByteArray(stringa).CopyTo(result, BASE.StructureSize + Len(ChannelNr) + 8 + Calibration.StructureSize + Len(Sampling) + Len(Storage) + 4 + Len(Resolution) + 8)

            Return result
        End Function

        Public Function StructureSize() As Integer
            Return (BASE.StructureSize + Len(ChannelNr) + 8 + Calibration.StructureSize + Len(Sampling) + Len(Storage) + 4 + Len(Resolution) + 8 + 16)
        End Function

        Public Function StrToByteArray(ByVal str As String) As Byte()
            Return System.Text.Encoding.UTF8.GetBytes(str)
        End Function
    End Structure

    ''' <summary>
    ''' Marks a dialog as active for the length of the shared message box, then puts back the
    ''' previous flag and returns the box's result.
    ''' </summary>
    Public Function Filtered_Gestione_MsgBox(ByVal owner As Form, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal LinguaSel As String, ByVal tipo As MsgBoxStyle, ByVal ID As Short, Optional ByVal Arg() As String = Nothing) As MsgBoxResult
        Dim ancorAttiva As Boolean
        ancorAttiva = Me.dialogActive
        Me.dialogActive = True
        Filtered_Gestione_MsgBox = IxneLor.Dialogs.Gestione_MsgBox(owner, My.Application.Info.Title, ApplicationMenu, CommonMenu, LinguaSel, tipo, ID, Arg)
        Me.dialogActive = ancorAttiva
    End Function

    ''' <summary>
    ''' Same flag handling as the message box wrapper. The typed text is returned trimmed, and
    ''' cancelinout reports a cancel back through the reference.
    ''' </summary>
    Public Function Filtered_Gestione_InputBox(ByVal owner As Form, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal LinguaSel As String, ByVal ID As Short, ByVal Arg3() As String, ByVal defo As String, ByVal goodkey As String, Optional ByRef cancelinout As Boolean = False, Optional ByVal Parolamode As Boolean = False) As String
        Dim ancorAttiva As Boolean
        ancorAttiva = Me.dialogActive
        Me.dialogActive = True
        Filtered_Gestione_InputBox = Trim(IxneLor.Dialogs.Gestione_InputBox(owner, My.Application.Info.Title, ApplicationMenu, CommonMenu, LinguaSel, ID, Arg3, defo, goodkey, cancelinout, Parolamode))
        Me.dialogActive = ancorAttiva
    End Function

    ''' <summary>
    ''' Passes the name to the string helper along with the allowed set of letters, digits and
    ''' underscore, using '_' as the replacement. It then collapses each run of underscores into one
    ''' and adds a leading "I" when the first character is a digit. For example, if the helper
    ''' returns "3__rpm", the result is "I3_rpm". An empty name is returned unchanged.
    ''' </summary>
    Public Function DesNormalizzaNomeC(ByVal Nome As String) As String
        If Nome = "" Then Return Nome
        Dim validCHars As String
        validCHars = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_"
        Nome = LandaVik.StringModule.MASCHERA_INPUT_STRINGA_CUSTOM(Nome, validCHars, "_")
        While (Nome.Contains("__"))
            Nome = Replace(Nome, "__", "_")
        End While
        If IsNumeric(Nome.Substring(0, 1)) Then
            Nome = "I" & Nome
        End If
        Return Nome
    End Function

    ''' <summary>
    ''' The language index and string and the two menu sets are kept for the event dialog and for
    ''' every message or input box this class opens.
    ''' </summary>
    Public Sub New(ByVal LanguageIndex As Integer, ByVal LanguageString As String, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet)
        Me.currentLanguageIndex = LanguageIndex
        Me.currentLanguage = LanguageString
        Me.appMenuSet = ApplicationMenu
        Me.commonMenuSet = CommonMenu
    End Sub


    ''' <summary>
    ''' Formats 1.2 in the current culture and takes its second character, which is the decimal
    ''' separator, for example "." or ",".
    ''' </summary>
    Public Function GetSeparatore() As String
        Return Mid(Format(1.2F, ""), 2, 1)
    End Function


    ''' <summary>
    ''' The first 842 bytes are fixed: ten Byte fields, then 207 UInteger lap times (828 bytes) and
    ''' the 4-byte channel count. After them comes one 55-byte DataInfoOldLogger record per channel,
    ''' so three channels give 842 + 165 = 1007 bytes. lapTimes must hold at least 207 entries and
    ''' datainf at least numChannels.
    ''' </summary>
    <Serializable()>
    Public Structure DataForEncodeMDF
        Public f200ChNum As Byte
        Public f100ChNum As Byte
        Public f50ChNum As Byte
        Public f25ChNum As Byte
        Public f12ChNum As Byte
        Public f6ChNum As Byte
        Public f3ChNum As Byte
        Public f1ChNum As Byte
        Public absoluteLap As Byte
        Public absoluteRun As Byte
        Public lapTimes() As UInteger
        Public numChannels As UInteger
        Public datainf() As DataInfoOldLogger

        Public Function ToByteArray() As Byte()
            Dim result(842 - 1) As Byte
            Dim f As Int32 = 0

            Dim byteArray(Len(f200ChNum) - 1) As Byte
            byteArray = BitConverter.GetBytes(f200ChNum)
            byteArray.CopyTo(result, f)
            f = f + Len(f200ChNum)
            byteArray = BitConverter.GetBytes(f100ChNum)
            byteArray.CopyTo(result, f)
            f = f + Len(f100ChNum)
            byteArray = BitConverter.GetBytes(f50ChNum)
            byteArray.CopyTo(result, f)
            f = f + Len(f50ChNum)
            byteArray = BitConverter.GetBytes(f25ChNum)
            byteArray.CopyTo(result, f)
            f = f + Len(f25ChNum)
            byteArray = BitConverter.GetBytes(f12ChNum)
            byteArray.CopyTo(result, f)
            f = f + Len(f12ChNum)
            byteArray = BitConverter.GetBytes(f6ChNum)
            byteArray.CopyTo(result, f)
            f = f + Len(f6ChNum)
            byteArray = BitConverter.GetBytes(f3ChNum)
            byteArray.CopyTo(result, f)
            f = f + Len(f3ChNum)
            byteArray = BitConverter.GetBytes(f1ChNum)
            byteArray.CopyTo(result, f)
            f = f + Len(f1ChNum)
            byteArray = BitConverter.GetBytes(absoluteLap)
            byteArray.CopyTo(result, f)
            f = f + Len(absoluteLap)
            byteArray = BitConverter.GetBytes(absoluteRun)
            byteArray.CopyTo(result, f)
            f = f + Len(absoluteRun)
            For v As Int32 = 0 To 206
                byteArray = BitConverter.GetBytes(lapTimes(v))
                byteArray.CopyTo(result, f)
                f = f + Len(lapTimes(v))
            Next
            byteArray = BitConverter.GetBytes(numChannels)
            byteArray.CopyTo(result, f)
            f = f + Len(numChannels)
            ' The result grows by the length of each channel record, and f keeps the write
            ' position at the end of the last record.
            For h As Int32 = 0 To numChannels - 1
                Dim bites As Byte() = datainf(h).ToByteArray
                ReDim Preserve result(result.Length + bites.Length - 1)
                bites.CopyTo(result, f)
                f = f + bites.Length
            Next

            Return result
        End Function

    End Structure

    ''' <summary>
    ''' The number of lap-time slots that DataForEncodeMDF.ToByteArray writes (indexes 0 to 206).
    ''' </summary>
    Public Const MAXLAP As Int32 = 207

    ''' <summary>
    ''' Fields are laid out one after another, with offset f advancing by each field's Len. The
    ''' total is 16 + 8 + 3 + 16 + 2 + 4 + 6 = 55 bytes. The two strings advance f by their actual
    ''' lengths. The 55-byte layout therefore holds only when nome has 16 ASCII characters and unita
    ''' has 8; shorter strings move the later fields forward and leave zero bytes at the end.
    ''' </summary>
    <Serializable()>
    Public Structure DataInfoOldLogger
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=16)>
        Public nome As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=8)>
        Public unita As String
        Public bytes As Byte
        Public complementoA2 As Byte
        Public conversionType As Byte
        Public Gain1 As Single
        Public Offset1 As Single
        Public Gain2 As Single
        Public Offset2 As Single
        Public decimali As Byte
        Public zeroFlag As Byte
        Public zeroValue As UInteger
        Public loggerChId As UShort
        Public periodoScelto As UShort
        Public periodoMax As UShort

        Public Function ToByteArray() As Byte()
            Dim result(55 - 1) As Byte
            Dim f As Int32 = 0
            Dim byteArray(15) As Byte
            Dim s As String
            s = nome
            StrToByteArray(s).CopyTo(result, f)
            f = f + Len(nome)
            byteArray = New Byte(7) {}
            s = unita
            StrToByteArray(s).CopyTo(result, f)
            f = f + Len(unita)
            byteArray = BitConverter.GetBytes(bytes)
            byteArray.CopyTo(result, f)
            f = f + Len(bytes)
            byteArray = BitConverter.GetBytes(complementoA2)
            byteArray.CopyTo(result, f)
            f = f + Len(complementoA2)
            byteArray = BitConverter.GetBytes(conversionType)
            byteArray.CopyTo(result, f)
            f = f + Len(conversionType)
            byteArray = BitConverter.GetBytes(Gain1)
            byteArray.CopyTo(result, f)
            f = f + Len(Gain1)
            byteArray = BitConverter.GetBytes(Offset1)
            byteArray.CopyTo(result, f)
            f = f + Len(Offset1)
            byteArray = BitConverter.GetBytes(Gain2)
            byteArray.CopyTo(result, f)
            f = f + Len(Gain2)
            byteArray = BitConverter.GetBytes(Offset2)
            byteArray.CopyTo(result, f)
            f = f + Len(Offset2)
            byteArray = BitConverter.GetBytes(decimali)
            byteArray.CopyTo(result, f)
            f = f + Len(decimali)
            byteArray = BitConverter.GetBytes(zeroFlag)
            byteArray.CopyTo(result, f)
            f = f + Len(zeroFlag)
            byteArray = BitConverter.GetBytes(zeroValue)
            byteArray.CopyTo(result, f)
            f = f + Len(zeroValue)
            byteArray = BitConverter.GetBytes(loggerChId)
            byteArray.CopyTo(result, f)
            f = f + Len(loggerChId)
            byteArray = BitConverter.GetBytes(periodoScelto)
            byteArray.CopyTo(result, f)
            f = f + Len(periodoScelto)
            byteArray = BitConverter.GetBytes(periodoMax)
            byteArray.CopyTo(result, f)
            f = f + Len(periodoMax)
            Return result
        End Function

        Public Function StrToByteArray(ByVal str As String) As Byte()
            Return System.Text.Encoding.UTF8.GetBytes(str)
        End Function
    End Structure

    ''' <summary>
    ''' A band in chart time. NormalizeMatrix moves StartValue and EndValue onto the uniform grid;
    ''' ToolIndex is passed through unchanged.
    ''' </summary>
    Public Structure BandaType
        Public ToolIndex As Int32
        Public StartValue As Double
        Public EndValue As Double
    End Structure

    Public Structure BandInfoType
        'definisce l'indice assoluto della Banda all'interno dell'arraylist delle bande che alimente il chart.
        Public Index As Int32

        '0 = lo strumento che rappresenta l'inizio della banda era disponibile(ho trovato il giro corretto -Lap-); 
        ' - 1 = lo strumento che rappresenta la fine della banda era disponibile (ho trovato il giro corretto -Lap-);
        'definisce cosa bisogna salvare del giro che doveva essere analizzato nel file MDF 
        Public Side As Int32

    End Structure

    Public Structure Mdf_info

        ' definisce le caratteristiche del file di origine dei dati registrati

        ' caratteristiche del veicolo 
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=512)>
        Public nomeFile As String
        ' caratteristiche del professionista
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)>
        Public author As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)>
        Public organization As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)>
        Public project As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)>
        Public measurementObj As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=512)>
        Public comments As String
    End Structure

End Class
