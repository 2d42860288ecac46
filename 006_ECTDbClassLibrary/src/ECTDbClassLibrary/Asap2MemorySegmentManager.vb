Imports System.IO

Namespace ECTDbClassLibrary
Public Class Asap2MemorySegmentManager

    Public Structure MEMORY_SEGMENT
        Public Name As String
        Public LongIdentifier As String
        Public PrgType As PrgTypesEnum
        Public MemoryType As MemoryTypesEnum
        Public Attribute As AttributesEnum
        Public StartAddress As ULong
        Public Size As ULong
        Public EndAddress As ULong
    End Structure

    Public Enum PrgTypesEnum
        CALIBRATION_VARIABLES = 0
        CODE = 1
        DATA = 2
        EXCLUDE_FROM_FLASH = 3
        OFFLINE_DATA = 4
        RESERVED = 5
        SERAM = 6
        VARIABLES = 7
    End Enum

    Public Enum MemoryTypesEnum
        EEPROM = 0
        EPROM = 1
        FLASH = 2
        RAM = 3
        ROM = 4
        REGISTER = 5
    End Enum

    Public Enum AttributesEnum
        INTERN = 0
        EXTERN = 1
    End Enum

    ''' <summary>
    ''' The order of these three lists must match the numeric values of PrgTypesEnum,
    ''' MemoryTypesEnum and AttributesEnum.
    ''' </summary>
    Private PrgTypeList As List(Of String) = New List(Of String) From {"CALIBRATION_VARIABLES", "CODE", "DATA", "EXCLUDE_FROM_FLASH", "OFFLINE_DATA", "RESERVED", "SERAM", "VARIABLES"}
    Private MemoryTypeList As List(Of String) = New List(Of String) From {"EEPROM", "EPROM", "FLASH", "RAM", "ROM", "REGISTER"}
    Private AttributeList As List(Of String) = New List(Of String) From {"INTERN", "EXTERN"}

    Private segments As List(Of MEMORY_SEGMENT) = New List(Of MEMORY_SEGMENT)
    Dim _SegmentsInitialized As Boolean = False
    Dim _SegmentsOverlapped As Boolean = False

    Public ReadOnly Property SegmentsInitialized As Boolean
        Get
            Return _SegmentsInitialized
        End Get
    End Property

    Public ReadOnly Property SegmentsOverlapped As Boolean
        Get
            Return _SegmentsOverlapped
        End Get
    End Property

    Private ModParSourceFile As String

    Public Sub New()

        'Inizializzo la lista dei segmenti
        segments = New List(Of MEMORY_SEGMENT)
        _SegmentsInitialized = False
        _SegmentsOverlapped = False

    End Sub

    ''' <summary>
    ''' If the ini file does not exist, the list stays empty and both flags stay False.
    ''' </summary>
    Public Sub New(ByVal inifile As String)
        'Sulla base delle definizioni contenute nel file di mod_par, costruisco la struttura dei memory segments

        'Inizializzo la lista dei segmenti
        segments = New List(Of MEMORY_SEGMENT)
        _SegmentsInitialized = False
        _SegmentsOverlapped = False

        'Cerco nel file ini la lista dei memory segments
        If IO.File.Exists(inifile) Then

            Dim MemorySegmentFound As Boolean = False
            'Individuo e memorizzo il percorso del file .a2l
            For Each line In File.ReadAllLines(inifile)

                ' Once the [MOD_PAR] header has been seen, the first later SOURCE line with text
                ' after "=" is used, whatever section it sits in.
                If MemorySegmentFound = True AndAlso line.Trim.ToUpper.StartsWith("SOURCE") Then
                    'Cerco il segno di =
                    Dim i As Integer = line.IndexOf("=")
                    If i > -1 Then
                        If line.Length > i + 1 Then

                            ' Everything after the first "=" is kept, with surrounding whitespace trimmed.
                            line = line.Substring(i + 1, line.Length - i - 1).Trim
                            'Nella string line è contenuto tutto quello che c'è dopo il simbolo =
                            ModParSourceFile = line

                            Exit For

                        End If

                    End If
                End If

                If line.Trim.ToUpper = "[MOD_PAR]" Then
                    MemorySegmentFound = True

                End If

            Next

            ' The SOURCE value is taken relative to the ini file's folder. Path.Combine keeps it
            ' unchanged when it is already rooted.
            If ModParSourceFile IsNot Nothing Then ModParSourceFile = Path.Combine(Path.GetDirectoryName(inifile), ModParSourceFile)

            'Leggo il file .a2l
            If File.Exists(ModParSourceFile) Then

                ' Any exception during parsing is swallowed. SegmentsInitialized then stays False,
                ' and segments added before the failure stay in the list.
                Try
                    'Leggo l'intero file .a2l
                    Dim allLines As List(Of String) = File.ReadAllLines(ModParSourceFile).Where(Function(s) Not String.IsNullOrEmpty(s)).ToList

                    'Devo trovare la lista dei memory segments
                    '/begin MEMORY_SEGMENT
                    '/end MEMORY_SEGMENT

                    Dim allText As String = String.Join(" ", allLines)

                    'rimuovo tabulazioni e converto in spazio
                    allText = allText.Trim
                    ' Tabs become spaces so that SplitCampi only has to split on a single space
                    ' separator.
                    allText = allText.Replace(vbTab, " ")

                    'Separo a partire dagli spazi, ma non considero gli spazi all'interno delle stringhe
                    Dim campi() As String = SplitCampi(allText, " ", LandaVik.StringModule.Virgolette, True)

                    'rimuovo tutte le stringhe nulle
                    campi = campi.Where(Function(s) Not String.IsNullOrEmpty(s)).ToArray

                    'Individuo inizio e fine della sezione che definisce i memory segments
                    Dim successivo As String

                    For i As Integer = 0 To campi.Length - 1

                        Dim testo As String = campi(i)

                        successivo = ""
                        If i < campi.Length - 1 Then successivo = campi(i + 1)

                        ' i + 8 is the last field read, so this bound keeps every index below
                        ' campi.Length.
                        If testo = "/begin" And successivo = "MEMORY_SEGMENT" And i + 1 + 7 < campi.Length Then
                            'Ho trovato che inizia un memory segment
                            'All'interno del memory segment ci sono 7 elementi che caratterizzano il segmento
                            Dim segment As MEMORY_SEGMENT

                            'i + 2 è la posizione del nome
                            'i + 3 è la posizione della descrizione
                            'i + 4 è la posizione del PRG_TYPE
                            'i + 5 è la posizione del MEMORY_TYPE
                            'i + 6 è la posizione della ATTRIBUTE
                            'i + 7 è la posizione dello StartAddress
                            'i + 8 è la posizione dello Size

                            segment.Name = campi(i + 2)
                            ' SplitCampi keeps the quote characters in the token, so they are
                            ' removed here.
                            segment.LongIdentifier = campi(i + 3).Replace(LandaVik.StringModule.Virgolette, "")

                            ' Enum values follow the list order, so the list index is the enum
                            ' value. A keyword not in the list gives -1.
                            segment.PrgType = PrgTypeList.IndexOf(campi(i + 4))

                            segment.MemoryType = MemoryTypeList.IndexOf(campi(i + 5))

                            segment.Attribute = AttributeList.IndexOf(campi(i + 6))

                            segment.StartAddress = LandaVik.StringModule.ValEsa(campi(i + 7))

                            'Esempio di valore su file Hex:  "0x1FF*131072"

                            segment.Size = LandaVik.StringModule.ValEsa(campi(i + 8))

                            ' EndAddress is inclusive. For example, start 0x1000 and size 0x100
                            ' give end 0x10FF. When start and size are both zero the end is 0, so
                            ' the segment still covers address 0.
                            If segment.StartAddress + segment.Size > 0 Then segment.EndAddress = segment.StartAddress + segment.Size - 1 Else segment.EndAddress = 0

                            segments.Add(segment)

                        End If

                    Next

                    ' This is True even when the file defines no MEMORY_SEGMENT block.
                    _SegmentsInitialized = True

                    For i As Integer = 0 To segments.Count - 1
                        For j As Integer = 0 To segments.Count - 1
                            If j <> i Then
                                ' This is an inclusive interval test, so segments that only share
                                ' one boundary address count as overlapping. The search stops at
                                ' the first overlapping pair found.
                                If segments(i).StartAddress <= segments(j).EndAddress And segments(i).EndAddress >= segments(j).StartAddress Then
                                    _SegmentsOverlapped = True
                                    Exit For
                                End If
                            End If
                        Next
                        If _SegmentsOverlapped = True Then Exit For
                    Next

                Catch ex As Exception

                End Try


            End If

        End If


    End Sub

    ''' <summary>
    ''' belongToMoreThanOneSegment counts every segment, excluded types included, but the name comes
    ''' only from the non-excluded ones. So an address inside an excluded segment and a CODE segment
    ''' can return the CODE name with the flag set to True.
    ''' </summary>
    Public Function GetSegmentName(ByVal address As UInt64, ByVal excludedPrgTypeList As List(Of PrgTypesEnum), ByRef belongToMoreThanOneSegment As Boolean) As String
        'Esamino la lista dei segmenti e ritorno il nome del segmento al quale appartiene quell'indirizzo
        'Nella lista dei segmenti non devono comparire segmenti che hanno indirizzi in overlap
        'Gli eventuali tipi di programma indicati in exludedPrgTypeList vengono esclusi dalla lista dei segmenti
        'In caso un indirizzo appartenga a due o più segmenti diversi (overlapped), la variabile belongToMoreThanOneSegment viene posta a True e nella risposta viene ritornata la stringa vuota

        Dim Answer As String = ""

        belongToMoreThanOneSegment = False

        'Verifico prima se l'indirizzo appartiene a più segmenti
        Dim found As List(Of Integer) = New List(Of Integer)
        For i As Integer = 0 To segments.Count - 1

            If address <= segments(i).EndAddress And address >= segments(i).StartAddress Then
                found.Add(i)

            End If

        Next

        ' This is measured before any program type is removed.
        belongToMoreThanOneSegment = found.Count > 1

        found = New List(Of Integer)
        For i As Integer = 0 To segments.Count - 1

            ' excludedPrgTypeList must not be Nothing, because Contains is called on it for every
            ' segment.
            If excludedPrgTypeList.Contains(segments(i).PrgType) = False Then

                If address <= segments(i).EndAddress And address >= segments(i).StartAddress Then
                    found.Add(i)

                End If
            End If
        Next

        ' Two or more non-excluded matches give the same empty string as no match, so only the
        ' ByRef flag tells these cases apart.
        If found.Count = 1 Then
            Answer = segments(found(0)).Name
        ElseIf found.Count = 0 Then
            Answer = ""
        Else 'found.Count > 1
            Answer = ""

        End If

        Return Answer

    End Function

    ''' <summary>
    ''' A quote string toggles the in-quote state, and separators inside quotes do not split.
    ''' Adjacent separators produce empty tokens, which the caller filters out.
    ''' </summary>
    Private Function SplitCampi(ByVal line As String, ByVal separator As String, ByVal virgolette As String, ByVal caseSensitive As Boolean) As String()

        Dim ssep As Integer = 0
        Dim insidequote As Boolean = False

        'Separo in campi la riga
        Dim alElements = New ArrayList

        For i As Integer = 0 To line.Length - 1

            ' The quote check runs before the separator check, so a quote character is never
            ' treated as a separator.
            If Not virgolette Is Nothing AndAlso String.Compare(line.Substring(i, virgolette.Length), virgolette, caseSensitive) = 0 Then
                ' Are we inside a quoted string?
                insidequote = Not (insidequote)
            ElseIf Not insidequote AndAlso Not separator Is Nothing AndAlso String.Compare(line.Substring(i, separator.Length), separator, caseSensitive) = 0 Then

                ' Are we at a token seperator?

                alElements.Add(line.Substring(ssep, i - ssep))

                ' Set start to end of current token
                ssep = i + 1

            End If

        Next

        ' A trailing token is added only when text follows the last separator.
        If ssep < line.Length Then
            alElements.Add(line.Substring(ssep, line.Length - ssep))
        End If

        ' Return an array containing our result
        Dim sElements(alElements.Count - 1) As String
        alElements.CopyTo(sElements)

        SplitCampi = sElements

    End Function

    ''' <summary>
    ''' Addresses and sizes are written as "0x" hex text. EndAddress is not a column.
    ''' </summary>
    Public Function GetSegmentTable() As DataTable
        'Costruisco la tabella dei segmenti
        Dim T As DataTable
        T = New DataTable
        T.TableName = "MemorySegment"

        T.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("Name", 10, Nothing))
        T.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("LongIdentifier", 10, Nothing))
        T.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("PrgType", 10, Nothing))
        T.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("MemoryType", 10, Nothing))
        T.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("Attribute", 10, Nothing))
        T.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("StartAddress", 10, Nothing))
        T.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("Size", 10, Nothing))

        For Each rec As MEMORY_SEGMENT In segments
            Dim R As DataRow = T.NewRow

            R("Name") = rec.Name
            R("LongIdentifier") = rec.LongIdentifier
            R("PrgType") = If(rec.PrgType >= 0, PrgTypeList(rec.PrgType), "")

            R("MemoryType") = If(rec.MemoryType >= 0, MemoryTypeList(rec.MemoryType), "")
            R("Attribute") = If(rec.Attribute >= 0, AttributeList(rec.Attribute), "")
            R("StartAddress") = "0x" & LandaVik.StringModule.HEX_From_Dec(rec.StartAddress)
            R("Size") = "0x" & LandaVik.StringModule.HEX_From_Dec(rec.Size)

            T.Rows.Add(R)

        Next

        GetSegmentTable = T


    End Function


End Class
End Namespace
