' Turns text descriptor files into calibration-object definitions and stores them as rows of the
' device's DataSet. It also rewrites limit-relative scalings once limit values are read from a
' table file. ImportaDescrittore reads the file, splits it into sections when "[DESCRIPTOR]"
' markers exist, and calls Leggi_descrittore_DA_FILE on each section. That call fills the shared
' arrays DESCRIZIONE, DescrizioneInumero and LimitTable with 1-based objects, groups and computed
' byte/bit offsets, and ImportaElementiDescrittore_OnlyData then reads those arrays to insert
' group, value, curve, map, cuboid, limit and type rows, so the two must run in that order on the
' same instance. EliminaLimitiDescrittore fills ValoriLimite from a binary table, replaces
' relative scalings through CorreggiScale, turns each limit row into a plain value row and deletes
' the limit rows, while ExportToCSV pairs DataSet objects with the parsed array by offset and
' length and writes one semicolon-separated line per object.
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar.SuperGrid.Style
Imports LandaVik
Imports IxneLor
Imports GallaNor
Imports GallaNor.CommonModuleAC
Imports LandaVik.LorneNex
Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports ECTDbClassLibrary.ZenbeDor

Namespace ECTDbClassLibrary
    ''' <summary>
    ''' Holds the parse result between calls: the private arrays are rebuilt by every
    ''' Leggi_descrittore_DA_FILE call and read afterwards by the import, scaling and export
    ''' methods, so one instance handles one descriptor at a time.
    ''' </summary>
    Public Class ECTDescriptor
        Implements IDisposable

        ''' <summary>
        ''' Every row insert, lookup and scaling change in this class goes through this device's
        ''' DeviceDataSet; ImportaDescrittore's own localdevice argument is used only for its
        ''' duplicate check, the duplicate-group cleanup and the final validation.
        ''' </summary>
        Private m_localdevice As ECTDevice
        ''' <summary>
        ''' Supplies the current form, menus, language selection and dialog state passed to every
        ''' message box and input box raised here; extern_Selected_Language + 1 also picks which
        ''' description slot names an object in error messages.
        ''' </summary>
        Private m_sharedvars As IxdeLioSharedVariablesClass

        'numero dei gruppi letti dal descrittore
        Private NumeroGruppi As Int32
        'numero degli oggetti letti dal descrittore
        Private NumeroOggetti As Int32
        ''' <summary>
        ''' Parsed objects live at indices 1..NumeroOggetti; slot 0 is reset like the others but
        ''' never filled, and because its byte length stays 0 it serves as the "no partner yet"
        ''' target when LimitTable holds 0.
        ''' </summary>
        Private DESCRIZIONE As OggettoDescrittoreClassProDesFile()
        ''' <summary>
        ''' Groups occupy indices 1..NumeroGruppi; every object's groupNList holds indices into this
        ''' array, starting at its own index 1.
        ''' </summary>
        Private DescrizioneInumero As GallaNor.EvneZa.GRUPPO_TIPO()
        'indice dell'oggetto descrittore per ogni tipo di limite
        Private LimitTable As Int32()
        'valori dei limiti per ogni tipo di limite
        Private ValoriLimite As Double()

        Public ReadOnly Property Localdevice As ECTDevice
            Get
                Return m_localdevice
            End Get
        End Property

        Public ReadOnly Property Sharedvars As IxdeLioSharedVariablesClass
            Get
                Return m_sharedvars
            End Get
        End Property

        ''' <summary>
        ''' Only stores the two references; the descriptor arrays stay unallocated until
        ''' Leggi_descrittore_DA_FILE runs, so the export and import methods need a parse first.
        ''' </summary>
        Public Sub New(IN_SharedVars As IxdeLioSharedVariablesClass, ByVal IN_localdevice As ECTDevice)
            MyBase.New()

            m_localdevice = IN_localdevice
            m_sharedvars = IN_SharedVars

        End Sub


        Public Structure Oggetti_replicati_type
            Dim indice_oggetto As Int32
            Dim indice_gruppo As Int32
        End Structure

        ''' <summary>
        ''' One non-blank input line with its classification; Kind stays 0 for lines that start with
        ''' anything other than a space, "@" or "#" and are not group lines.
        ''' </summary>
        Private Structure DescriptorLine
            Dim Text As String 'riga corrente letta dal descrittore
            Dim Kind As Int16  '1= riga dei nomi delle variabili;2 riga dei dati; 3=riga dei gruppi
        End Structure

        ''' <summary>
        ''' restituisce la riga del descrittore all'indice passato, oppure una riga vuota se l'indice supera il vettore
        ''' </summary>
        ''' <param name="righe">vettore di righe discriminate con il tipo di dato</param>
        ''' <param name="indice">indice riga</param>
        Private Function SET_RigaCorrent(ByVal righe() As DescriptorLine, ByVal indice As Int32) As DescriptorLine

            Dim x As DescriptorLine

            ' Returning an empty line of Kind 0 past the end lets the read-ahead loops, which
            ' continue while Kind is 1 or 3, stop at the end of input instead of raising
            ' IndexOutOfRangeException; the four parameter reads of a truncated object likewise
            ' get empty text.
            If indice <= UBound(righe) Then
                x = righe(indice)
            Else
                x = New DescriptorLine With {.Text = "", .Kind = 0}
            End If
            Return x

        End Function

        ''' <summary>
        ''' funzione che decodifica il contenuto del descrittore letto dal file
        ''' </summary>
        ''' <param name="listonazza">contiene il vettore delle righe lette contenute nel descrittore</param>
        ''' <returns>false se c'è stato un errore in lettura, true se è andato tutto bene</returns>
        Public Function Leggi_descrittore_DA_FILE(ByVal listonazza() As String) As Boolean

            Dim ind_oggetto As Int32
            Dim s As Int32
            Dim k As Int32
            Dim a As Int32
            ' The result stays False until the very end, so every early Return after a failed
            ' limit lookup reports failure while the arrays remain partly filled.
            Leggi_descrittore_DA_FILE = False

            'variabili locali
            Dim x As Byte

            Dim tmpstring As String = ""
            Dim tipo_testo As String = ""
            Dim pos1, pos2, k2 As Int32

            Dim top_word As New ByteBitClass

            Dim lunghezza As Int16
            Dim k1 As Int16

            Dim groupN() As Int32

            Dim RigheDescrittore() As DescriptorLine
            Dim ind_riga_di_oggetto As Int32 = 0
            Dim ultimo_gruppo_in_analisi As Int16
            Dim nrighe_descrittore, nuovi_gruppi_T_max As Int32

            'gruppi letti nella riga di gruppo corrente
            Dim GruppiRiga(-1) As GallaNor.EvneZa.GRUPPO_TIPO

            Dim indice_templato As Int32
            Dim stringa As String
            Dim conta_un As Int32
            Dim ind_bb As Int32
            Dim replicati As Int32

            Dim leggi_righe As Boolean = True
            Dim ctu As Boolean

            ultimo_gruppo_in_analisi = 0
            nuovi_gruppi_T_max = 0
            nrighe_descrittore = 0

            ' Each call starts from fresh arrays, so nothing from an earlier descriptor survives;
            ' ValoriLimite is also cleared here, so every limit value seen during this parse is 0.
            ReDim DescrizioneInumero(0)
            DescrizioneInumero(0).Initialize()

            ReDim DESCRIZIONE(0)

            ' Sized 0..30 because limit type codes go up to 30 and are used directly as indices,
            ' including the partner code + 10 of types 14..20.
            ReDim LimitTable(30)
            ReDim ValoriLimite(30)

            ReDim groupN(0)

            ' Running layout cursor: QByte is the next free byte and QBit the next free bit inside
            ' it; offsets start at byte 1, which is why the DataSet import and ExportToCSV
            ' subtract 1 to get 0-based offsets.
            top_word.QByte = 1
            top_word.QBit = 0
            NumeroGruppi = 0
            NumeroOggetti = 0

            'le righe vengono messe a partire dall'indice 1
            ReDim RigheDescrittore(UBound(listonazza) + 1)

            ' First pass: classifies and compacts the lines into RigheDescrittore from index 1,
            ' dropping lines of two characters or fewer once trailing spaces are removed.
            For s = 0 To UBound(listonazza)
                tmpstring = RTrim(listonazza(s))
                'estraggo le righe non nulle
                If Len(tmpstring) > 2 Then
                    If leggi_righe Then
                        ind_riga_di_oggetto = ind_riga_di_oggetto + 1
                        RigheDescrittore(ind_riga_di_oggetto).Text = tmpstring
                        ' A group line must be longer than 11 characters and contain "[GROUP]"
                        ' anywhere, case-insensitive: `[GROUP] "AB"` (12 characters) qualifies,
                        ' `[GROUP]"A"` (10) does not and falls through to the first-character
                        ' test, where "[" leaves it at Kind 0.
                        If Len(UCase(tmpstring)) > (Len("[GROUP]") + 4) Then
                            If InStr(UCase(tmpstring), "[GROUP]") > 0 Then
                                RigheDescrittore(ind_riga_di_oggetto).Kind = 3
                                ultimo_gruppo_in_analisi = ultimo_gruppo_in_analisi + 1
                            End If
                        End If
                        ' Non-group lines are counted only to size DESCRIZIONE; a leading space
                        ' marks a description line (Kind 1) and "@" or "#" marks a parameter line
                        ' (Kind 2).
                        If RigheDescrittore(ind_riga_di_oggetto).Kind <> 3 Then
                            nrighe_descrittore = nrighe_descrittore + 1
                            'discrimino il tipo di riga
                            Select Case Left(RigheDescrittore(ind_riga_di_oggetto).Text, 1)
                                Case " "
                                    RigheDescrittore(ind_riga_di_oggetto).Kind = 1
                                Case "@", "#"
                                    RigheDescrittore(ind_riga_di_oggetto).Kind = 2
                            End Select

                        End If
                    End If
                End If
            Next

            'ridimensiono il descrittore nuovo in funzione dei dati che devo allocarci
            ReDim Preserve RigheDescrittore(ind_riga_di_oggetto)

            ' Preallocates one slot per group line as a first guess; a group line can name several
            ' groups, so the insertion loop below still grows the array when NumeroGruppi passes
            ' it.
            If ultimo_gruppo_in_analisi > UBound(DescrizioneInumero) Then
                Dim primo_nuovo As Int32 = UBound(DescrizioneInumero) + 1
                ReDim Preserve DescrizioneInumero(ultimo_gruppo_in_analisi)
                For a = primo_nuovo To ultimo_gruppo_in_analisi
                    DescrizioneInumero(a).Initialize()
                Next

            End If
            ' Estimates the object count assuming five lines per object (one description plus four
            ' parameter lines); CInt rounds, so 23 lines give 4.6 and 5 slots, and more objects
            ' grow the array later.
            nuovi_gruppi_T_max = CInt(nrighe_descrittore / 5)

            If nuovi_gruppi_T_max > UBound(DESCRIZIONE) Then
                ReDim Preserve DESCRIZIONE(nuovi_gruppi_T_max)
            End If

            'resetto la tabella dei limiti
            For k = 1 To UBound(LimitTable)
                LimitTable(k) = 0
            Next

            For k = 1 To UBound(DescrizioneInumero)
                DescrizioneInumero(k).Initialize()
            Next

            'resetto le variabili di descrittore
            For k = 0 To UBound(DESCRIZIONE)
                DESCRIZIONE(k) = New OggettoDescrittoreClassProDesFile()
                DESCRIZIONE(k).groupNList = New Int32(0) {}
                DESCRIZIONE(k).tipo = 0
                For j As Int32 = 1 To UBound(DESCRIZIONE(k).DescrizioneOggetto)
                    DESCRIZIONE(k).DescrizioneOggetto(j) = ""
                Next
                DESCRIZIONE(k).Unita = ""
                For i As Int32 = 1 To 4
                    DESCRIZIONE(k).riga(i).Reset()
                Next i
                DESCRIZIONE(k).byte_inizio.QByte = 0
                DESCRIZIONE(k).byte_inizio.QBit = 0
                DESCRIZIONE(k).lunghezza_in_bytes.QByte = 0
                DESCRIZIONE(k).lunghezza_in_bytes.QBit = 0
                DESCRIZIONE(k).BytesSingolaVar = 1
                'variabile di controllo per sapere se l'oggetto corrente e' gia' stato letto
                DESCRIZIONE(k).Signed = False
                DESCRIZIONE(k).GiaLetto = False
                DESCRIZIONE(k).ThreeD_type = False
                DESCRIZIONE(k).tipoBP = 0
                DESCRIZIONE(k).tipondim = 0
            Next
            ' Objects that appear before any group line share this array, whose index 1 holds 0
            ' and so points at group slot 0 rather than a real group; the per-group count below
            ' starts at 1 and never counts them.
            ReDim groupN(1)
            groupN(1) = 0

            ReDim GruppiRiga(0)
            GruppiRiga(0).Initialize()

            ' ind_oggetto is also advanced inside the body, by LeggiGruppiDaRiga through its ByRef
            ' index and by the object reader, and always left on the last consumed line so that
            ' Next lands on the first unread one.
            For ind_oggetto = 1 To ind_riga_di_oggetto
                tmpstring = SET_RigaCorrent(RigheDescrittore, ind_oggetto).Text
                ' Lines containing two adjacent quote characters are only echoed to
                ' SuperDebugPrint; parsing continues unchanged.
                If tmpstring.Contains(StringModule.Virgolette() + StringModule.Virgolette()) Then
                    CommonModuleAC.SuperDebugPrint(tmpstring)
                End If
                'analizzo le righe che possono essere di gruppo oppure di oggetto
                If SET_RigaCorrent(RigheDescrittore, ind_oggetto).Kind = 3 Then
                    'leggo i gruppi della riga corrente
                    indice_templato = LeggiGruppiDaRiga(RigheDescrittore, ind_oggetto, GruppiRiga)
                    'appena trovato un nuovo gruppo resetto gli indici dei gruppi della variabile
                    ReDim groupN(0)

                    'ciclo inserimento vettore gruppi trovati nella riga corrente
                    For a = 1 To indice_templato
                        ' conta_un receives the index of an already known group with the same
                        ' level-1 name, or stays 0 when the name is new.
                        conta_un = 0
                        'mi assicuro che questo gruppo non sia già presente
                        For j As Int32 = 1 To NumeroGruppi
                            ' Matching compares only the level-1 names, case-insensitively; stored
                            ' groups always have a non-empty level-1 name, so an entry whose
                            ' level-1 name is empty cannot match here.
                            If UCase(DescrizioneInumero(j).nome(1)) = UCase(GruppiRiga(a).nome(1)) Then
                                ReDim Preserve groupN(UBound(groupN) + 1)
                                groupN(UBound(groupN)) = j
                                conta_un = j
                                Exit For
                            End If
                        Next
                        'se questo gruppo non è stato trovato allora
                        If conta_un = 0 Then
                            ' An entry without a level-1 name takes the first non-empty name from
                            ' levels 2..10, so names "", "", "X" become "X" at level 1; the
                            ' promoted name is not compared again with the known groups, and
                            ' ZenbeDor.EliminoGruppiDuplicati runs after each import.
                            If GruppiRiga(a).nome(1) = "" Then
                                ind_bb = 2
                                Do
                                    If GruppiRiga(a).nome(ind_bb) <> "" Then
                                        GruppiRiga(a).nome(1) = GruppiRiga(a).nome(ind_bb)
                                        Exit Do
                                    End If
                                    ind_bb = ind_bb + 1
                                Loop While ind_bb <= 10
                            End If
                            'se esiste il nome del gruppo nuovo lo copio nell'array dei gruppi
                            If GruppiRiga(a).nome(1) <> "" Then
                                NumeroGruppi = NumeroGruppi + 1
                                If UBound(DescrizioneInumero) < NumeroGruppi Then
                                    ReDim Preserve DescrizioneInumero(NumeroGruppi)
                                    DescrizioneInumero(NumeroGruppi).Initialize()
                                End If
                                DescrizioneInumero(NumeroGruppi) = GruppiRiga(a)
                                ' groupN was recreated for this group line, so objects read under
                                ' earlier group lines keep their own arrays while every object
                                ' under this one shares the new array.
                                ReDim Preserve groupN(UBound(groupN) + 1)
                                groupN(UBound(groupN)) = NumeroGruppi
                            End If
                        End If

                    Next

                Else

                    ' Any line that is not a group line starts an object, even one of Kind 0 or 2;
                    ' k1 counts its description lines, one per language slot.
                    k1 = 0
                    NumeroOggetti = NumeroOggetti + 1

                    ' Grows the object array one slot at a time when the five-lines-per-object
                    ' estimate was too low.
                    If UBound(DESCRIZIONE) < NumeroOggetti Then

                        ReDim Preserve DESCRIZIONE(NumeroOggetti)
                        DESCRIZIONE(NumeroOggetti) = New OggettoDescrittoreClassProDesFile()

                    End If
                    Dim ind_settato As Int32 = NumeroOggetti

                    DESCRIZIONE(ind_settato).BytesSingolaVar = 1

                    ' Assigns the array itself, so all objects under the same group lines hold the
                    ' same array instance.
                    DESCRIZIONE(ind_settato).groupNList = groupN
                    'leggo le righe di descrizione
                    Do

                        k1 = k1 + 1
                        ' Takes the text between space delimiters from position 1 as the type
                        ' code, with pos2 marking where the description text begins; each
                        ' description line rereads the type, so the last one wins.
                        StringModule.EstrapolaStringaFraDelimitatori(1, tmpstring, " ", " ", tipo_testo, pos1, pos2, StringComparison.Ordinal)

                        'leggo il tipo
                        DESCRIZIONE(ind_settato).tipo = CShort(Val(tipo_testo))

                        stringa = Trim(Right(tmpstring, Len(tmpstring) - pos2))

                        'Tolgo l'eventuale unita' se presente e la trasferisco in una variabile
                        If stringa.EndsWith("]") Then
                            ' Splits a trailing "[unit]": for "Pressure [bar]", k2 is 10, the unit
                            ' becomes Mid(..., 11, 3) = "bar" and the description becomes
                            ' "Pressure"; a "[" at position 1 leaves the text whole, and a later
                            ' line with a unit overwrites an earlier one.
                            k2 = InStrRev(stringa, "[")
                            If k2 > 1 And k2 < stringa.Length Then
                                DESCRIZIONE(ind_settato).Unita = Mid(stringa, k2 + 1, stringa.Length - k2 - 1)
                                'In stringa rimane la descrizione senza l'unita'
                                stringa = Left(stringa, k2 - 1).TrimEnd
                            End If
                        End If

                        ' Description lines fill slots 1, 2, ... in order; the import writes slots
                        ' 1 and 2 as DescL0 and DescL1, and error messages pick slot
                        ' extern_Selected_Language + 1.
                        DESCRIZIONE(ind_settato).DescrizioneOggetto(k1) = StringModule.DesNormalizzaGeneraleConSpazi(stringa)

                        ' Reads ahead while the next line is a description line, leaving
                        ' ind_oggetto on the first line after them, which is taken as parameter
                        ' row 1.
                        ind_oggetto = ind_oggetto + 1
                        tmpstring = SET_RigaCorrent(RigheDescrittore, ind_oggetto).Text
                    Loop While SET_RigaCorrent(RigheDescrittore, ind_oggetto).Kind = 1

                    'la sequenza standard di lettura e' della forma : variabile,tipo variabile,limiti min max,unita
                    tmpstring = SET_RigaCorrent(RigheDescrittore, ind_oggetto).Text
                    ' The four lines after the descriptions are parameter rows 1..4 in fixed
                    ' order, whatever their Kind; past the end of input they arrive as empty text.
                    LeggiRigaParametri(tmpstring, 1, DESCRIZIONE(ind_settato))

                    ind_oggetto = ind_oggetto + 1
                    tmpstring = SET_RigaCorrent(RigheDescrittore, ind_oggetto).Text
                    LeggiRigaParametri(tmpstring, 2, DESCRIZIONE(ind_settato))

                    ind_oggetto = ind_oggetto + 1
                    tmpstring = SET_RigaCorrent(RigheDescrittore, ind_oggetto).Text
                    LeggiRigaParametri(tmpstring, 3, DESCRIZIONE(ind_settato))

                    ind_oggetto = ind_oggetto + 1
                    tmpstring = SET_RigaCorrent(RigheDescrittore, ind_oggetto).Text
                    LeggiRigaParametri(tmpstring, 4, DESCRIZIONE(ind_settato))

                    ctu = True

                    ' Byte alignment: every type except the bit-packed 9 and 52 starts on a whole
                    ' byte, so a pending bit offset moves the cursor on, e.g. byte 10 bit 3
                    ' becomes byte 11 bit 0; 9 and 52 keep packing bits into the current byte.
                    Select Case DESCRIZIONE(ind_settato).tipo
                        Case 9 'Upper lim. of BP table
                        Case 52
                        Case Else
                            If top_word.QBit > 0 Then
                                top_word.QByte += 1
                                top_word.QBit = 0
                            End If
                    End Select

                    ' The start is taken after alignment; the limit cases below may overwrite it
                    ' with the start of their partner.
                    DESCRIZIONE(ind_settato).byte_inizio.QByte = top_word.QByte
                    DESCRIZIONE(ind_settato).byte_inizio.QBit = top_word.QBit
                    Select Case DESCRIZIONE(ind_settato).tipo

                        ' Row 1 field 0 gives the byte length; anything under 8 is replaced by 32,
                        ' so a declared length of 4 reserves 32 bytes and the cursor moves 32
                        ' bytes on.
                        Case 50 ' TWO-BYTE-VARIABLE
                            DESCRIZIONE(ind_settato).BytesSingolaVar = 1
                            DESCRIZIONE(ind_settato).lunghezza_in_bytes.QByte = DESCRIZIONE(ind_settato).riga(1).TMP_PRO_DES_ParaDes0
                            If DESCRIZIONE(ind_settato).lunghezza_in_bytes.QByte < 8 Then
                                DESCRIZIONE(ind_settato).lunghezza_in_bytes.QByte = 32
                            End If
                            top_word.QByte += DESCRIZIONE(ind_settato).lunghezza_in_bytes.QByte
                            top_word.QBit = 0
                            lunghezza = DESCRIZIONE(ind_settato).lunghezza_in_bytes.QByte

                        Case 51 'ONE-BYTE-VARIABLE

                            DESCRIZIONE(ind_settato).BytesSingolaVar = 1
                            DESCRIZIONE(ind_settato).lunghezza_in_bytes.QByte = DESCRIZIONE(ind_settato).riga(1).TMP_PRO_DES_ParaDes0
                            top_word.QByte += DESCRIZIONE(ind_settato).lunghezza_in_bytes.QByte
                            top_word.QBit = 0

                        ' Bit field: the length in bits is row 1 field 0 and the cursor advances
                        ' by bits, carrying whole bytes into QByte; CByte raises OverflowException
                        ' if the bit sum passes 255.
                        Case 52 'TWO-BYTE-BIT-VARIABLE
                            DESCRIZIONE(ind_settato).BytesSingolaVar = 0
                            DESCRIZIONE(ind_settato).lunghezza_in_bytes.QByte = 0
                            DESCRIZIONE(ind_settato).lunghezza_in_bytes.QBit = CByte(DESCRIZIONE(ind_settato).riga(1).TMP_PRO_DES_ParaDes0)
                            top_word.QBit = CByte(top_word.QBit + DESCRIZIONE(ind_settato).riga(1).TMP_PRO_DES_ParaDes0)
                            If top_word.QBit >= 8 Then
                                ' CByte rounds to the nearest even integer instead of truncating,
                                ' hence the downward correction: with QBit 12, 12 / 8 = 1.5 rounds
                                ' to 2, 2 × 8 > 12 so x becomes 1, giving one more byte and QBit
                                ' 4.
                                x = CByte(top_word.QBit / 8)
                                If x * 8 > top_word.QBit Then
                                    x = CByte(x - 1)
                                End If
                                top_word.QByte = top_word.QByte + x
                                top_word.QBit = CByte(top_word.QBit - x * 8)
                            End If

                        Case 6 'ONE-BYTE-SIGN_VALUE
                            DESCRIZIONE(ind_settato).BytesSingolaVar = 1
                            DESCRIZIONE(ind_settato).lunghezza_in_bytes.QByte = DESCRIZIONE(ind_settato).riga(1).TMP_PRO_DES_ParaDes0
                            top_word.QByte += DESCRIZIONE(ind_settato).lunghezza_in_bytes.QByte
                            top_word.QBit = 0

                        ' Element size comes from row 2 field 0: 1 gives 1 byte, 4 gives 4 bytes,
                        ' every other value 2 bytes; row 1 field 2 equal to 1 marks the value as
                        ' signed, and only one element is reserved.
                        Case 1, 10 'Lin. table
                            With DESCRIZIONE(ind_settato)
                                Select Case .riga(2).TMP_PRO_DES_ParaDes0
                                    Case 1
                                        .BytesSingolaVar = 1
                                        lunghezza = 1
                                        If .riga(1).ParaDes2 = 1 Then
                                            .Signed = True
                                        Else
                                            .Signed = False
                                        End If
                                    Case 4
                                        .BytesSingolaVar = 4
                                        lunghezza = 4
                                        If .riga(1).ParaDes2 = 1 Then
                                            .Signed = True
                                        Else
                                            .Signed = False
                                        End If
                                    Case Else
                                        .BytesSingolaVar = 2
                                        lunghezza = 2
                                        If .riga(1).ParaDes2 = 1 Then
                                            .Signed = True
                                        Else
                                            .Signed = False
                                        End If
                                End Select

                                ' An absolute row ("@") takes its edit range from row 3 fields 1
                                ' and 2; a relative row uses row 2 field 1 as a limit code to look
                                ' up the object registered earlier in LimitTable, so limit objects
                                ' must precede the objects that refer to them, and a code outside
                                ' 0..30 raises IndexOutOfRangeException.
                                If (.riga(2).Assoluto) Then
                                    .riga(2).MinEdit = .riga(3).ParaDes1
                                    .riga(2).MaxEdit = .riga(3).ParaDes2
                                Else 'calcolo i dati relativi
                                    .riga(2).indice_correlato = LimitTable(CInt(.riga(2).ParaDes1))
                                    ' Calcola_conv_da_padre fails only when the referenced limit
                                    ' code has no registered object; the user then gets message
                                    ' 172 naming the object and the parse stops with False.
                                    If (Not Calcola_conv_da_padre(ind_settato, 2)) Then
                                        Dim conv_E_mess() As String = {.DescrizioneOggetto(Sharedvars.extern_Selected_Language + 1)}
                                        Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 172, conv_E_mess)
                                        Return Leggi_descrittore_DA_FILE
                                    End If
                                End If

                                .lunghezza_in_bytes.QByte = lunghezza
                                top_word.QByte += lunghezza
                                top_word.QBit = 0
                            End With
                        ' Bit-packed like type 52, but its bit length comes from row 2 field 0
                        ' rather than row 1; the same round-then-correct carry moves whole bytes
                        ' into QByte.
                        Case 9 'Upper lim. of BP table
                            With DESCRIZIONE(ind_settato)
                                .BytesSingolaVar = 0
                                If .riga(1).ParaDes2 = 1 Then
                                    .Signed = True
                                Else
                                    .Signed = False
                                End If

                                If (.riga(2).Assoluto) Then
                                    .riga(2).MinEdit = .riga(3).ParaDes1
                                    .riga(2).MaxEdit = .riga(3).ParaDes2
                                Else
                                    .riga(2).indice_correlato = LimitTable(CInt(.riga(2).ParaDes1))
                                    If (Not Calcola_conv_da_padre(ind_settato, 2)) Then
                                        Dim conv_E_mess() As String = {.DescrizioneOggetto(Sharedvars.extern_Selected_Language + 1)}
                                        Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 172, conv_E_mess)
                                        Return Leggi_descrittore_DA_FILE
                                    End If
                                End If

                                .lunghezza_in_bytes.QByte = 0
                                .lunghezza_in_bytes.QBit = CByte(.riga(2).TMP_PRO_DES_ParaDes0)

                                top_word.QBit = CByte(top_word.QBit + .riga(2).TMP_PRO_DES_ParaDes0)

                                If top_word.QBit >= 8 Then
                                    x = CByte(top_word.QBit / 8)
                                    If x * 8 > top_word.QBit Then
                                        x = CByte(x - 1)
                                    End If
                                    top_word.QByte = top_word.QByte + x
                                    top_word.QBit = CByte(top_word.QBit - x * 8)
                                End If
                            End With
                        ' One-dimensional table with n breakpoints taking 2 × n bytes (n = row 3
                        ' field 0), e.g. 6 breakpoints reserve 12 bytes; the cursor needs no bit
                        ' reset because alignment already left QBit at 0.
                        Case 7 'T.curve:one value + n.bp.1 3D linearised
                            With DESCRIZIONE(ind_settato)
                                .BytesSingolaVar = 1
                                .tipondim = 1
                                .tipoBP = 2
                                .Signed = False

                                lunghezza = CShort(.riga(3).TMP_PRO_DES_ParaDes0 * 2)

                                .Bp1Count = .riga(3).TMP_PRO_DES_ParaDes0
                                If (Not .riga(2).Assoluto) Then
                                    .riga(2).indice_correlato = LimitTable(CInt(.riga(2).ParaDes1))
                                    If (Not Calcola_conv_da_padre(ind_settato, 2)) Then
                                        Dim conv_E_mess() As String = {.DescrizioneOggetto(Sharedvars.extern_Selected_Language + 1)}
                                        Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 172, conv_E_mess)
                                        Return Leggi_descrittore_DA_FILE
                                    End If
                                End If

                                ' Riduci_i_limiti receives the object's current length, which this
                                ' case assigns only at its end.
                                Call .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                                If (Not .riga(3).Assoluto) Then
                                    .riga(3).indice_correlato = LimitTable(CInt(.riga(3).ParaDes1))
                                    If (Not Calcola_conv_da_padre(ind_settato, 3)) Then
                                        Dim conv_E_mess() As String = {.DescrizioneOggetto(Sharedvars.extern_Selected_Language + 1)}
                                        Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 172, conv_E_mess)
                                        Return Leggi_descrittore_DA_FILE
                                    End If
                                End If

                                Call .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                                .lunghezza_in_bytes.QByte = lunghezza
                                top_word.QByte += lunghezza

                            End With
                        ' Two-dimensional table sized n1 + n2 + n1 × n2 bytes from rows 3 and 4: 4
                        ' and 3 breakpoints give 7 + 12 = 19 bytes.
                        Case 8 'C.c.: one value + n.bp.1 +n.tp 3D linearised
                            With DESCRIZIONE(ind_settato)
                                .BytesSingolaVar = 1
                                .tipondim = 2
                                .tipoBP = 2
                                .Signed = False

                                lunghezza = 0
                                lunghezza = CShort(lunghezza + (.riga(3).TMP_PRO_DES_ParaDes0 + .riga(4).TMP_PRO_DES_ParaDes0))
                                lunghezza = CShort(lunghezza + (.riga(3).TMP_PRO_DES_ParaDes0 * .riga(4).TMP_PRO_DES_ParaDes0))

                                .Bp1Count = .riga(3).TMP_PRO_DES_ParaDes0
                                .Bp2Count = .riga(4).TMP_PRO_DES_ParaDes0

                                If (Not .riga(2).Assoluto) Then
                                    .riga(2).indice_correlato = LimitTable(CInt(.riga(2).ParaDes1))
                                    If (Not Calcola_conv_da_padre(ind_settato, 2)) Then
                                        Dim conv_E_mess() As String = {.DescrizioneOggetto(Sharedvars.extern_Selected_Language + 1)}
                                        Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 172, conv_E_mess)
                                        Return Leggi_descrittore_DA_FILE
                                    End If
                                End If

                                Call .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                                If (Not .riga(3).Assoluto) Then
                                    .riga(3).indice_correlato = LimitTable(CInt(.riga(3).ParaDes1))
                                    If (Not Calcola_conv_da_padre(ind_settato, 3)) Then
                                        Dim conv_E_mess() As String = {.DescrizioneOggetto(Sharedvars.extern_Selected_Language + 1)}
                                        Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 172, conv_E_mess)
                                        Return Leggi_descrittore_DA_FILE
                                    End If
                                End If

                                Call .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                                If (Not .riga(4).Assoluto) Then
                                    .riga(4).indice_correlato = LimitTable(CInt(.riga(4).ParaDes1))
                                    If (Not Calcola_conv_da_padre(ind_settato, 4)) Then
                                        Dim conv_E_mess() As String = {.DescrizioneOggetto(Sharedvars.extern_Selected_Language + 1)}
                                        Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 172, conv_E_mess)
                                        Return Leggi_descrittore_DA_FILE
                                    End If
                                End If

                                Call .riga(4).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                                .ThreeD_type = False

                                .lunghezza_in_bytes.QByte = lunghezza
                                top_word.QByte += lunghezza

                            End With
                        ' Row 1 field 1 selects the layout: 0 stores breakpoints and values in 2 ×
                        ' n bytes, while 1, 2 and 3 mark equispaced breakpoints and store only the
                        ' n values, so 8 breakpoints take 16 or 8 bytes.
                        Case 2 'T.CURVE:1 VALUE + N.BP
                            With DESCRIZIONE(ind_settato)
                                .BytesSingolaVar = 1
                                .tipondim = 1
                                .tipoBP = 1
                                .Signed = False

                                Select Case .riga(1).ParaDes1
                                    Case 0
                                        lunghezza = CShort(.riga(3).TMP_PRO_DES_ParaDes0 * 2)
                                    Case 1
                                        .Equispaziato = True
                                        lunghezza = CShort(.riga(3).TMP_PRO_DES_ParaDes0)
                                    Case 2
                                        .Equispaziato = True
                                        lunghezza = CShort(.riga(3).TMP_PRO_DES_ParaDes0)
                                    Case 3
                                        .Equispaziato = True
                                        lunghezza = CShort(.riga(3).TMP_PRO_DES_ParaDes0)
                                End Select

                                .Bp1Count = .riga(3).TMP_PRO_DES_ParaDes0

                                If (Not .riga(2).Assoluto) Then
                                    .riga(2).indice_correlato = LimitTable(CInt(.riga(2).ParaDes1))
                                    If (Not Calcola_conv_da_padre(ind_settato, 2)) Then
                                        Dim conv_E_mess() As String = {.DescrizioneOggetto(Sharedvars.extern_Selected_Language + 1)}
                                        Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 172, conv_E_mess)
                                        Return Leggi_descrittore_DA_FILE
                                    End If
                                End If

                                Call .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                                If (Not .riga(3).Assoluto) Then
                                    .riga(3).indice_correlato = LimitTable(CInt(.riga(3).ParaDes1))
                                    If (Not Calcola_conv_da_padre(ind_settato, 3)) Then
                                        Dim conv_E_mess() As String = {.DescrizioneOggetto(Sharedvars.extern_Selected_Language + 1)}
                                        Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 172, conv_E_mess)
                                        Return Leggi_descrittore_DA_FILE
                                    End If
                                End If

                                Call .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                                .lunghezza_in_bytes.QByte = lunghezza
                                top_word.QByte += lunghezza

                            End With
                        ' Row 1 field 0 chooses the layout: 0 and 1 store both breakpoint axes and
                        ' the n1 × n2 values (1 adds one byte), 2 stores only the values and marks
                        ' the axes equispaced; with 4 and 3 breakpoints that is 19, 20 or 12
                        ' bytes.
                        Case 3 'C.C.: 2 vals+n.bp.1+n.bp2
                            With DESCRIZIONE(ind_settato)
                                .BytesSingolaVar = 1
                                .tipondim = 2
                                .tipoBP = 1
                                .Signed = False

                                ' Mode 1 normally means a third dimension described by row 1; if
                                ' row 1 fields 1..4 are all 0 it is downgraded to mode 0, with the
                                ' start and the cursor moved one byte on, so 4 × 3 breakpoints
                                ' still consume 1 + 19 = 20 bytes like mode 1.
                                If .riga(1).TMP_PRO_DES_ParaDes0 = 1 Then
                                    .ThreeD_type = True
                                    If .riga(1).ParaDes1 = 0 And .riga(1).ParaDes3 = 0 And .riga(1).ParaDes2 = 0 And .riga(1).ParaDes4 = 0 Then
                                        .riga(1).TMP_PRO_DES_ParaDes0 = 0
                                        DESCRIZIONE(ind_settato).byte_inizio.QByte = DESCRIZIONE(ind_settato).byte_inizio.QByte + 1
                                        top_word.QByte += 1
                                        .ThreeD_type = False
                                    End If
                                Else
                                    .ThreeD_type = False
                                End If

                                Select Case .riga(1).TMP_PRO_DES_ParaDes0
                                    Case 0
                                        lunghezza = 0
                                        lunghezza = CShort(lunghezza + (.riga(3).TMP_PRO_DES_ParaDes0 + .riga(4).TMP_PRO_DES_ParaDes0))
                                        lunghezza = CShort(lunghezza + (.riga(3).TMP_PRO_DES_ParaDes0 * .riga(4).TMP_PRO_DES_ParaDes0))
                                        .Equispaziato = False

                                    Case 1
                                        lunghezza = 0
                                        lunghezza = CShort(lunghezza + (.riga(3).TMP_PRO_DES_ParaDes0 + .riga(4).TMP_PRO_DES_ParaDes0))
                                        lunghezza = CShort(lunghezza + (.riga(3).TMP_PRO_DES_ParaDes0 * .riga(4).TMP_PRO_DES_ParaDes0))
                                        lunghezza = CShort(lunghezza + 1)
                                        .Equispaziato = False

                                    Case 2
                                        lunghezza = CShort(.riga(3).TMP_PRO_DES_ParaDes0 * .riga(4).TMP_PRO_DES_ParaDes0)
                                        .Equispaziato = True
                                End Select

                                .Bp1Count = .riga(3).TMP_PRO_DES_ParaDes0
                                .Bp2Count = .riga(4).TMP_PRO_DES_ParaDes0

                                If (Not .riga(2).Assoluto) Then
                                    .riga(2).indice_correlato = LimitTable(CInt(.riga(2).ParaDes1))
                                    If (Not Calcola_conv_da_padre(ind_settato, 2)) Then
                                        Dim conv_E_mess() As String = {.DescrizioneOggetto(Sharedvars.extern_Selected_Language + 1)}
                                        Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 172, conv_E_mess)
                                        Return Leggi_descrittore_DA_FILE
                                    End If
                                End If

                                Call .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                                If (Not .riga(3).Assoluto) Then
                                    .riga(3).indice_correlato = LimitTable(CInt(.riga(3).ParaDes1))
                                    If (Not Calcola_conv_da_padre(ind_settato, 3)) Then
                                        Dim conv_E_mess() As String = {.DescrizioneOggetto(Sharedvars.extern_Selected_Language + 1)}
                                        Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 172, conv_E_mess)
                                        Return Leggi_descrittore_DA_FILE
                                    End If
                                End If

                                Call .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                                If (Not .riga(4).Assoluto) Then
                                    .riga(4).indice_correlato = LimitTable(CInt(.riga(4).ParaDes1))
                                    If (Not Calcola_conv_da_padre(ind_settato, 4)) Then
                                        Dim conv_E_mess() As String = {.DescrizioneOggetto(Sharedvars.extern_Selected_Language + 1)}
                                        Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 172, conv_E_mess)
                                        Return Leggi_descrittore_DA_FILE
                                    End If
                                End If

                                Call .riga(4).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                                ' Only a three-dimensional object scales row 1, so only then does
                                ' a relative row 1 need its limit resolved.
                                If (.ThreeD_type) Then
                                    If (Not .riga(1).Assoluto) Then
                                        .riga(1).indice_correlato = LimitTable(CInt(.riga(1).ParaDes1))
                                        If (Not Calcola_conv_da_padre(ind_settato, 1)) Then
                                            Dim conv_E_mess() As String = {.DescrizioneOggetto(Sharedvars.extern_Selected_Language + 1)}
                                            Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 172, conv_E_mess)
                                            Return Leggi_descrittore_DA_FILE
                                        End If
                                    End If
                                End If

                                .lunghezza_in_bytes.QByte = lunghezza
                                top_word.QByte += lunghezza

                            End With
                        ' Two-byte elements: n breakpoints and n values take n × 2 × 2 bytes, e.g.
                        ' 5 breakpoints reserve 20 bytes; the length is computed after both rows
                        ' are scaled.
                        Case 4 'Map:2 vals.:n.bp.1
                            With DESCRIZIONE(ind_settato)
                                .tipondim = 1
                                .tipoBP = 1
                                .BytesSingolaVar = 2
                                .Signed = False
                                If (Not .riga(2).Assoluto) Then
                                    .riga(2).indice_correlato = LimitTable(CInt(.riga(2).ParaDes1))
                                    If (Not Calcola_conv_da_padre(ind_settato, 2)) Then
                                        Dim conv_E_mess() As String = {.DescrizioneOggetto(Sharedvars.extern_Selected_Language + 1)}
                                        Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 172, conv_E_mess)
                                        Return Leggi_descrittore_DA_FILE
                                    End If
                                End If

                                Call .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                                If (Not .riga(3).Assoluto) Then
                                    .riga(3).indice_correlato = LimitTable(CInt(.riga(3).ParaDes1))
                                    If (Not Calcola_conv_da_padre(ind_settato, 3)) Then
                                        Dim conv_E_mess() As String = {.DescrizioneOggetto(Sharedvars.extern_Selected_Language + 1)}
                                        Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 172, conv_E_mess)
                                        Return Leggi_descrittore_DA_FILE
                                    End If
                                End If

                                Call .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                                lunghezza = CShort(.riga(3).TMP_PRO_DES_ParaDes0 * 2 * 2)

                                .Bp1Count = .riga(3).TMP_PRO_DES_ParaDes0

                                .lunghezza_in_bytes.QByte = lunghezza
                                top_word.QByte += lunghezza

                            End With
                        ' Two-byte elements for both axes and the grid: (n1 + n2) × 2 + n1 × n2 ×
                        ' 2, so 4 and 3 breakpoints give 14 + 24 = 38 bytes.
                        Case 5 'Map:1 value+n.bp.1+n.bp2
                            With DESCRIZIONE(ind_settato)
                                .tipondim = 2
                                .tipoBP = 1
                                .BytesSingolaVar = 2
                                .Signed = False

                                lunghezza = 0
                                lunghezza = CShort(lunghezza + (.riga(3).TMP_PRO_DES_ParaDes0 + .riga(4).TMP_PRO_DES_ParaDes0) * 2)
                                lunghezza = CShort(lunghezza + .riga(3).TMP_PRO_DES_ParaDes0 * .riga(4).TMP_PRO_DES_ParaDes0 * 2)

                                .Bp1Count = .riga(3).TMP_PRO_DES_ParaDes0
                                .Bp2Count = .riga(4).TMP_PRO_DES_ParaDes0

                                If (Not .riga(2).Assoluto) Then
                                    .riga(2).indice_correlato = LimitTable(CInt(.riga(2).ParaDes1))
                                    If (Not Calcola_conv_da_padre(ind_settato, 2)) Then
                                        Dim conv_E_mess() As String = {.DescrizioneOggetto(Sharedvars.extern_Selected_Language + 1)}
                                        Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 172, conv_E_mess)
                                        Return Leggi_descrittore_DA_FILE
                                    End If
                                End If

                                Call .riga(2).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                                If (Not .riga(3).Assoluto) Then
                                    .riga(3).indice_correlato = LimitTable(CInt(.riga(3).ParaDes1))
                                    If (Not Calcola_conv_da_padre(ind_settato, 3)) Then
                                        Dim conv_E_mess() As String = {.DescrizioneOggetto(Sharedvars.extern_Selected_Language + 1)}
                                        Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 172, conv_E_mess)
                                        Return Leggi_descrittore_DA_FILE
                                    End If
                                End If

                                Call .riga(3).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                                If (Not .riga(4).Assoluto) Then
                                    .riga(4).indice_correlato = LimitTable(CInt(.riga(4).ParaDes1))
                                    If (Not Calcola_conv_da_padre(ind_settato, 4)) Then
                                        Dim conv_E_mess() As String = {.DescrizioneOggetto(Sharedvars.extern_Selected_Language + 1)}
                                        Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 172, conv_E_mess)
                                        Return Leggi_descrittore_DA_FILE
                                    End If
                                End If

                                Call .riga(4).Riduci_i_limiti(.BytesSingolaVar, .lunghezza_in_bytes, .Signed, .FloatValue)

                                .ThreeD_type = False

                                .lunghezza_in_bytes.QByte = lunghezza
                                top_word.QByte += lunghezza

                            End With
                        ' Limit codes 12 and 22 share one 4-byte field: whichever comes first
                        ' reserves it, and the second copies its partner's start and length and
                        ' reserves nothing. LimitTable(22) is still 0 for the first one, which
                        ' reads slot 0 with length 0 and so takes the reserving branch; e.g. 12 at
                        ' byte 40 takes 40..43, and a later 22 also gets start 40, length 4.
                        Case 12 'msb limiti variabile corrente
                            With DESCRIZIONE(ind_settato)
                                .BytesSingolaVar = 2
                                LimitTable(.tipo) = ind_settato
                                .riga(3).MinEdit = .riga(3).ParaDes1
                                .riga(3).MaxEdit = .riga(3).ParaDes2
                                If DESCRIZIONE(LimitTable(22)).lunghezza_in_bytes.QByte > 0 Then
                                    .byte_inizio.QByte = DESCRIZIONE(LimitTable(22)).byte_inizio.QByte
                                    .lunghezza_in_bytes.QByte = DESCRIZIONE(LimitTable(22)).lunghezza_in_bytes.QByte
                                Else
                                    .lunghezza_in_bytes.QByte = 4
                                    lunghezza = 4
                                    top_word.QByte += lunghezza
                                End If
                            End With
                        Case 22 'msb limiti variabile corrente
                            With DESCRIZIONE(ind_settato)
                                .BytesSingolaVar = 2
                                LimitTable(.tipo) = ind_settato
                                .riga(3).MinEdit = .riga(3).ParaDes1
                                .riga(3).MaxEdit = .riga(3).ParaDes2
                                If DESCRIZIONE(LimitTable(12)).lunghezza_in_bytes.QByte > 0 Then
                                    .byte_inizio.QByte = DESCRIZIONE(LimitTable(12)).byte_inizio.QByte
                                    .lunghezza_in_bytes.QByte = DESCRIZIONE(LimitTable(12)).lunghezza_in_bytes.QByte
                                Else
                                    .lunghezza_in_bytes.QByte = 4
                                    lunghezza = 4
                                    top_word.QByte += lunghezza
                                End If
                            End With
                        ' Codes 13 and 23 pair the same way, but row 1 field 2 sets the size: 0
                        ' gives two-byte values in a 4-byte field, any other value one-byte values
                        ' in a 2-byte field.
                        Case 13 'min limit of one byte variable
                            With DESCRIZIONE(ind_settato)
                                If DESCRIZIONE(ind_settato).riga(1).ParaDes2 = 0 Then
                                    .BytesSingolaVar = 2
                                    lunghezza = 4
                                Else
                                    .BytesSingolaVar = 1
                                    lunghezza = 2
                                End If
                                LimitTable(.tipo) = ind_settato
                                .riga(3).MinEdit = .riga(3).ParaDes1
                                .riga(3).MaxEdit = .riga(3).ParaDes2
                                If DESCRIZIONE(LimitTable(23)).lunghezza_in_bytes.QByte > 0 Then
                                    .byte_inizio.QByte = DESCRIZIONE(LimitTable(23)).byte_inizio.QByte
                                    .lunghezza_in_bytes.QByte = DESCRIZIONE(LimitTable(23)).lunghezza_in_bytes.QByte
                                Else
                                    .lunghezza_in_bytes.QByte = lunghezza
                                    top_word.QByte += lunghezza
                                End If
                            End With
                        Case 23 'min limit of one byte variable
                            With DESCRIZIONE(ind_settato)
                                If DESCRIZIONE(ind_settato).riga(1).ParaDes2 = 0 Then
                                    .BytesSingolaVar = 2
                                    lunghezza = 4
                                Else
                                    .BytesSingolaVar = 1
                                    lunghezza = 2
                                End If

                                LimitTable(.tipo) = ind_settato
                                .riga(3).MinEdit = .riga(3).ParaDes1
                                .riga(3).MaxEdit = .riga(3).ParaDes2
                                If DESCRIZIONE(LimitTable(13)).lunghezza_in_bytes.QByte > 0 Then
                                    .byte_inizio.QByte = DESCRIZIONE(LimitTable(13)).byte_inizio.QByte
                                    .lunghezza_in_bytes.QByte = DESCRIZIONE(LimitTable(13)).lunghezza_in_bytes.QByte
                                Else
                                    .lunghezza_in_bytes.QByte = lunghezza
                                    top_word.QByte += lunghezza
                                End If

                            End With

                        ' Codes 14..20 pair with code + 10 (24..30) and always use two-byte values
                        ' in a 4-byte field; the first of each pair reserves the space.
                        Case 14, 15, 16, 17, 18, 19, 20 'limite massimo di valore fisso
                            With DESCRIZIONE(ind_settato)
                                .BytesSingolaVar = 2
                                lunghezza = 4
                                LimitTable(.tipo) = ind_settato
                                .riga(3).MinEdit = .riga(3).ParaDes1
                                .riga(3).MaxEdit = .riga(3).ParaDes2
                                If DESCRIZIONE(LimitTable(.tipo + 10)).lunghezza_in_bytes.QByte > 0 Then
                                    .byte_inizio.QByte = DESCRIZIONE(LimitTable(.tipo + 10)).byte_inizio.QByte
                                    .lunghezza_in_bytes.QByte = DESCRIZIONE(LimitTable(.tipo + 10)).lunghezza_in_bytes.QByte
                                Else
                                    .lunghezza_in_bytes.QByte = lunghezza
                                    top_word.QByte += lunghezza
                                End If
                            End With
                        Case 24, 25, 26, 27, 28, 29, 30
                            With DESCRIZIONE(ind_settato)
                                .BytesSingolaVar = 2
                                lunghezza = 4
                                LimitTable(.tipo) = ind_settato
                                .riga(3).MinEdit = .riga(3).ParaDes1
                                .riga(3).MaxEdit = .riga(3).ParaDes2
                                If DESCRIZIONE(LimitTable(.tipo - 10)).lunghezza_in_bytes.QByte > 0 Then
                                    .byte_inizio.QByte = DESCRIZIONE(LimitTable(.tipo - 10)).byte_inizio.QByte
                                    .lunghezza_in_bytes.QByte = DESCRIZIONE(LimitTable(.tipo - 10)).lunghezza_in_bytes.QByte
                                Else
                                    .lunghezza_in_bytes.QByte = lunghezza
                                    top_word.QByte += lunghezza
                                End If
                            End With
                        ' Any other type code reserves no bytes; the cursor stays where alignment
                        ' left it.
                        Case Else
                            ctu = False
                    End Select

                End If

            Next ind_oggetto

            'conto gli oggetti appartenenti a ciascun gruppo
            For ind_gruppo As Int32 = 1 To NumeroGruppi
                ' Counts, for each group, the objects whose group list contains it, leaving out
                ' type 51; an object in several groups counts in each.
                replicati = 0
                For a = 1 To NumeroOggetti
                    If ArrayModule.GroupArrayINTContieneCommon(DESCRIZIONE(a).groupNList, ind_gruppo) = True Then
                        If (DESCRIZIONE(a).tipo <> 51) Then
                            replicati += 1
                        End If
                    End If
                Next

                DescrizioneInumero(ind_gruppo).numero_oggetti = CShort(replicati)

            Next

            ' Trims both arrays to the counts actually read, dropping unused estimate slots; slot
            ' 0 stays in both.
            ReDim Preserve DESCRIZIONE(NumeroOggetti)
            ReDim Preserve DescrizioneInumero(NumeroGruppi)
            For local_i As Integer = 0 To NumeroGruppi
                DescrizioneInumero(local_i).FixNothing()
            Next

            ' Reached only when every line was consumed without a failed limit lookup.
            Leggi_descrittore_DA_FILE = True
            Return Leggi_descrittore_DA_FILE

        End Function

        ''' <summary>
        ''' legge i gruppi dalle righe di gruppo consecutive a partire dall'indice passato
        ''' e restituisce il numero di gruppi letti nell'ultima riga
        ''' </summary>
        Private Function LeggiGruppiDaRiga(ByRef righe() As DescriptorLine, ByRef indice As Int32, ByRef gruppi() As GallaNor.EvneZa.GRUPPO_TIPO) As Int32

            ' livello is the group level, one per consecutive group line; names on the same line
            ' fill the same level of successive entries.
            Dim livello As Int16 = 0
            Dim nome_gruppo As String = ""

            ' Replaces the caller's array through ByRef, so GruppiRiga never keeps entries from an
            ' earlier group block.
            ReDim gruppi(0)
            gruppi(0).Initialize()

            Dim ultimo As Int16
            Dim primo As Int32 = 0
            Dim posmassima As Int32 = 0
            Dim k As Int32

            'ricerco fino a che non arrivo alla prossima riga che non sia di gruppo
            Dim prossima_stringa = SET_RigaCorrent(righe, indice).Text
            ' Example: lines `[GROUP] "A" "B"` and `[GROUP] "a1" "b1"` give entry 1 names A, a1
            ' and entry 2 names B, b1; if the second line named only one group, entry 2 would keep
            ' just B and the count returned would be 1.
            Do
                livello = CShort(livello + 1)
                k = 1
                ultimo = 0
                Do
                    ' Finds the next quoted name at or after position k; primo and posmassima are
                    ' the positions of its quote pair, and no valid pair ends the inner loop.
                    StringModule.EstrapolaStringaFraDelimitatori(k, prossima_stringa, StringModule.Virgolette(), StringModule.Virgolette(), nome_gruppo, primo, posmassima, StringComparison.Ordinal)
                    If primo > 0 And posmassima > primo Then
                        ultimo = CShort(ultimo + 1)

                        'redimensiono l'array se devo
                        If UBound(gruppi) < ultimo Then
                            ReDim Preserve gruppi(ultimo)
                            gruppi(ultimo).Initialize()
                        End If

                        'i gruppi che iniziano con ! non devono essere visualizzati
                        gruppi(ultimo).GroupISVisible = (Not nome_gruppo.StartsWith("!"))

                        ' Names are normalised and upper-cased here, so later group matching is
                        ' case-insensitive; the visibility set just above is overwritten at each
                        ' level, so the last line's leading "!" decides.
                        gruppi(ultimo).nome(livello) = StringModule.DesNormalizzaGeneraleConSpazi(Trim(nome_gruppo)).ToUpper

                        'continuo a cercare il prossimo gruppo nella stessa riga
                        k = posmassima + 2
                    Else
                        ' Resetting primo ends the scan of this line when no further quoted pair
                        ' exists.
                        primo = 0
                    End If
                Loop While primo > 0
                indice = indice + 1
                prossima_stringa = SET_RigaCorrent(righe, indice).Text
            Loop While SET_RigaCorrent(righe, indice).Kind = 3
            ' Steps back onto the last group line so the caller's For Next moves to the first line
            ' after the block.
            indice = indice - 1
            ' Returns the number of names found on the last group line, not the total across
            ' lines.
            Return ultimo

        End Function


        ''' <summary>
        ''' calcola se necessario i limiti di una variabile non assoluta in funzione del padre corrente
        ''' </summary>
        ''' <param name="indice_oggetto">indice dell'oggetto descrittore</param>
        ''' <param name="indriga">indica il numero di riga dell'oggetto che ha la funzione di conversione</param>
        Public Function Calcola_conv_da_padre(ByRef indice_oggetto As Int32, ByRef indriga As Int32) As Boolean

            Calcola_conv_da_padre = False

            Dim pad_1 As Int16
            With DESCRIZIONE(indice_oggetto)

                ' indice_correlato is the DESCRIZIONE index of the limit object found through
                ' LimitTable; the upper value is read from ValoriLimite at that object's type code
                ' and the lower value at the type code of the object right after it, so a limit
                ' pair must sit in consecutive slots.
                pad_1 = CShort(.riga(indriga).indice_correlato)

                ' Index 0 means the limit code was never registered; the method then returns False
                ' and leaves the row unchanged.
                If pad_1 <> 0 Then
                    'se aggancio al limite minimo
                    If (.riga(indriga).Tipo_di_aggancio_al_limite = 1) Then
                        ' Attach mode 1 (field 4 of a relative row) edits 0..range, mode 2 edits
                        ' symmetrically around 0, and any other mode edits lower..upper directly;
                        ' with upper 1000 and lower 200 that is 0..800, -400..400 or 200..1000.
                        .riga(indriga).MaxEdit = ValoriLimite(DESCRIZIONE(pad_1).tipo) - ValoriLimite(DESCRIZIONE(pad_1 + 1).tipo)
                        .riga(indriga).MinEdit = 0

                        'se aggancio alla media
                    ElseIf (.riga(indriga).Tipo_di_aggancio_al_limite = 2) Then
                        .riga(indriga).MaxEdit = (ValoriLimite(DESCRIZIONE(pad_1).tipo) - ValoriLimite(DESCRIZIONE(pad_1 + 1).tipo)) / 2
                        .riga(indriga).MinEdit = -.riga(indriga).MaxEdit

                    Else
                        'altrimenti significa che è un aggancio secco
                        .riga(indriga).MaxEdit = ValoriLimite(DESCRIZIONE(pad_1).tipo)
                        .riga(indriga).MinEdit = ValoriLimite(DESCRIZIONE(pad_1 + 1).tipo)
                    End If

                    ' Builds a linear conversion (G1·p + O1) / (G2·p + O2) with G1 = range / 256,
                    ' G2 = 0 and O2 = 1; the offset is 0, -G1 × 128 or the lower limit per mode.
                    ' For range 800 in mode 2, G1 = 3.125 and O1 = -400, so raw 0 gives -400 and
                    ' raw 256 gives 400.
                    .riga(indriga).ParaDes1 = (ValoriLimite(DESCRIZIONE(pad_1).tipo) - ValoriLimite(DESCRIZIONE(pad_1 + 1).tipo)) / 256

                    If (.riga(indriga).Tipo_di_aggancio_al_limite = 1) Then
                        .riga(indriga).ParaDes2 = 0

                    ElseIf (.riga(indriga).Tipo_di_aggancio_al_limite = 2) Then
                        .riga(indriga).ParaDes2 = -.riga(indriga).ParaDes1 * 128

                    Else
                        .riga(indriga).ParaDes2 = ValoriLimite(DESCRIZIONE(pad_1 + 1).tipo)
                    End If
                    ' ParaDes3 and ParaDes4 are the denominator's gain and offset; 0 and 1 make
                    ' the conversion purely linear.
                    .riga(indriga).ParaDes3 = 0
                    .riga(indriga).ParaDes4 = 1

                    Calcola_conv_da_padre = True

                End If

            End With

        End Function



        ''' <summary>
        ''' Reads through a legacy file number; empty lines and lines not starting with "@" or "#"
        ''' are skipped, and when none is found K keeps the last line read and the result is False.
        ''' </summary>
        Public Overloads Function INPUT_DI_RIGA_DATI(ByVal FILENUM As Integer, ByRef K As String) As Boolean
            'restituisce true solo se trova una riga di dati prima della fine del file
            Dim aux As String
            INPUT_DI_RIGA_DATI = False

            Do While Not EOF(FILENUM)
                K = LineInput(FILENUM)
                If (Len(K) > 0) Then
                    aux = Left(K, 1)
                    If (aux = "@" OrElse aux = "#") Then
                        INPUT_DI_RIGA_DATI = True
                        Exit Do
                    End If
                End If
            Loop

        End Function


        Public Function FormattaData(ByRef DataIntabella As String) As String
            Dim Mese, Giorno, Anno As String
            ' The trimmed value is written back to the caller through ByRef.
            DataIntabella = Trim(DataIntabella)
            ' Only a 10-character value is converted; any other length yields an empty string.
            If Len(DataIntabella) <> 10 Then
                FormattaData = ""
                Exit Function

            End If
            ' Characters 4-5 become the first output field, and the last two characters of the
            ' 7-10 span become the last one.
            Mese = Mid(DataIntabella, 4, 2)
            Anno = Right(Mid(DataIntabella, 7, 4), 2)
            ' Characters 1-2 are inserted into a fixed date string that VB6_Formatxx formats as
            ' dd/mmm/yyyy; characters 4-6 of that result, the abbreviated month, become the middle
            ' output field.
            Giorno = StringModule.VB6_Formatxx("28/" & Mid(DataIntabella, 1, 2) & "/1999", "dd/mmm/yyyy")
            Giorno = Mid(Giorno, 4, 3)

            FormattaData = Mese & "/" & Giorno & "/" & Anno

        End Function

        Public Function ImportaDescrittore(ByVal localdevice As ECTDevice, ByVal localElfo As ElfClass, ByVal NomeCompleto As String, userinteraction As Boolean) As Boolean
            ' The bare file name becomes the descriptor name when the file has no "[DESCRIPTOR]"
            ' sections.
            Dim nomeFile = UCase(FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(NomeCompleto))

            Dim nomeFileConEstensione As String = UCase(UCase(FileModule.GetExtension(NomeCompleto)))

            'controllo che sia leggibile
            Dim Categoria As LandaVik.LorneNex.SoftwareCategory
            ' Replace strips the dot, so the extension is compared with DES, LDS and CDS, mapped
            ' to categories TAB, LRN and ECF; any other extension returns False before the file is
            ' read.
            If nomeFileConEstensione = Replace(".DES", ".", "") Then
                Categoria = ECT_Consts.ECTFileCategoryTAB
            ElseIf nomeFileConEstensione = Replace(".LDS", ".", "") Then
                Categoria = ECT_Consts.ECTFileCategoryLRN
            ElseIf nomeFileConEstensione = Replace(".CDS", ".", "") Then
                Categoria = ECT_Consts.ECTFileCategoryECF
            Else
                Return False
            End If

            Dim FileDescText As String = My.Computer.FileSystem.ReadAllText(NomeCompleto)

            ' Tries CRLF first; only when a split produces a single element are LF and then CR
            ' tried, so a file with any one kind of line ending splits into its lines.
            Dim FileDescRows() As String = Split(FileDescText, vbCrLf)

            If FileDescRows.Length = 1 Then
                FileDescRows = Split(FileDescText, vbLf)

                If FileDescRows.Length = 1 Then
                    FileDescRows = Split(FileDescText, vbCr)

                End If

            End If

            ' Counts descriptors actually written; validation and the True result depend on at
            ' least one.
            Dim NumeroImportati As Integer = 0

            'qui riconosco più descrittori in uno stesso file (che devo leggere uno per uno)
            If (Not FileDescText.ToUpper.Contains("[DESCRIPTOR]")) Then
                ' Single-descriptor file: the prefix prompt is shown (ChiediPrefisso True), unlike
                ' in the sectioned branch.
                Dim NomeDescrittore As String = StringModule.DesNormalizzaNomeC(nomeFile)
                ' A descriptor whose normalised name already exists as a CalibrationTypes ID is
                ' refused with message 26 and the import ends with False; QuotaFiltro keeps quotes
                ' in the name from breaking the Select filter.
                If localdevice.DeviceDataSet.Tables.Contains("CalibrationTypes") AndAlso localdevice.DeviceDataSet.Tables("CalibrationTypes").Select("ID = '" + QuotaFiltro(NomeDescrittore) + "'").Length > 0 Then
                    Dim messaggio() As String = {vbCrLf + nomeFile + " -> " + NomeDescrittore}
                    Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 26, messaggio)
                    Return False
                End If

                If Leggi_descrittore_DA_FILE(FileDescRows) Then
                    If ImportaElementiDescrittore_OnlyData(NomeDescrittore, nomeFile, Categoria, True) Then
                        ' Groups are inserted by ID without merging names promoted during the
                        ' parse, so duplicates are removed after each successful import.
                        ZenbeDor.EliminoGruppiDuplicati(localdevice)
                        NumeroImportati = NumeroImportati + 1
                    End If
                End If

            Else
                Dim IndiciDescrittori() As DescriptorSection = {}

                ' Collects the name and row range of every section; sections are parsed
                ' independently because Leggi_descrittore_DA_FILE resets all shared arrays.
                SelectDescriptors(FileDescRows, IndiciDescrittori)

                For KBloccoDescrittori As Integer = 0 To IndiciDescrittori.Length - 1
                    nomeFile = IndiciDescrittori(KBloccoDescrittori).Name

                    Dim NomeDescrittore As String = StringModule.DesNormalizzaNomeC(nomeFile)
                    ' In the sectioned branch a duplicate name stops the whole import at once:
                    ' sections already written stay in the DataSet, but validation is skipped and
                    ' the result is False.
                    If localdevice.DeviceDataSet.Tables.Contains("CalibrationTypes") AndAlso localdevice.DeviceDataSet.Tables("CalibrationTypes").Select("ID = '" + QuotaFiltro(NomeDescrittore) + "'").Length > 0 Then
                        Dim messaggio() As String = {vbCrLf + nomeFile + " -> " + NomeDescrittore}
                        Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 26, messaggio)
                        Return False
                    End If

                    ' StartLine is the row after the marker and EndLine the last row before the
                    ' next marker, so a section on rows 1..5 copies 5 rows.
                    Dim NrigheFile As Integer = IndiciDescrittori(KBloccoDescrittori).EndLine - IndiciDescrittori(KBloccoDescrittori).StartLine + 1
                    Dim StrDescrittore(-1) As String
                    ReDim StrDescrittore(NrigheFile - 1)

                    Array.ConstrainedCopy(FileDescRows, IndiciDescrittori(KBloccoDescrittori).StartLine, StrDescrittore, 0, NrigheFile)

                    If Leggi_descrittore_DA_FILE(StrDescrittore) Then
                        If ImportaElementiDescrittore_OnlyData(NomeDescrittore, nomeFile, Categoria, False) Then
                            ZenbeDor.EliminoGruppiDuplicati(localdevice)
                            NumeroImportati = NumeroImportati + 1
                        End If
                    End If
                Next

            End If

            If NumeroImportati > 0 Then
                Dim definitiveValidation As Boolean = False
                ' Runs only after something was imported, first the full validation with
                ' definitiveValidation False and then the content check on the device.
                ECTDeviceValidationModule.Data_DbFullValidation(Sharedvars, localdevice, localElfo, definitiveValidation)
                localdevice.Data_VerificaContenutoDb(userinteraction)

                Return True

            Else
                Return False

            End If


        End Function

        ''' <summary>
        ''' Row range of one "[DESCRIPTOR]" section inside the split file; indices are 0-based into
        ''' that array.
        ''' </summary>
        Private Structure DescriptorSection
            Public Name As String
            Public StartLine As Integer
            Public EndLine As Integer

        End Structure

        Private Sub SelectDescriptors(ByVal FileDescRows() As String, ByRef StructureDescsList() As DescriptorSection)

            Dim PrevRow As String = ""
            Dim LastDescIndex As Integer
            For i As Integer = 0 To FileDescRows.Length - 1
                ' Blanks a marker row directly followed by another marker, so only the last of
                ' consecutive markers opens a section; the caller's array is changed, since an
                ' array passed ByVal still shares its elements.
                If (FileDescRows(i).ToUpper.StartsWith("[DESCRIPTOR]")) AndAlso (PrevRow.ToUpper.StartsWith("[DESCRIPTOR]")) Then
                    FileDescRows(i - 1) = ""
                End If
                PrevRow = FileDescRows(i).ToUpper
            Next

            LastDescIndex = -1
            For IndexRow As Integer = 0 To FileDescRows.Length - 1
                ' Example: markers at rows 0 and 6 in a 10-row file give sections 1..5 and 7..9;
                ' rows before the first marker belong to no section.
                If (FileDescRows(IndexRow).ToUpper.StartsWith("[DESCRIPTOR]")) Then
                    LastDescIndex = LastDescIndex + 1
                    ReDim Preserve StructureDescsList(LastDescIndex)

                    ' A marker with nothing after it gets a new GUID as its name, so unnamed
                    ' sections never share a name.
                    Dim MyGuid As Guid = Guid.NewGuid()
                    StructureDescsList(LastDescIndex).Name = MyGuid.ToString
                    ' Text after the marker, with quote characters removed and then trimmed, names
                    ' the section: `[DESCRIPTOR] "ABC"` gives ABC.
                    If FileDescRows(IndexRow).Length > "[DESCRIPTOR]".Length Then
                        StructureDescsList(LastDescIndex).Name = FileDescRows(IndexRow).Substring("[DESCRIPTOR]".Length, FileDescRows(IndexRow).Length - "[DESCRIPTOR]".Length)
                        StructureDescsList(LastDescIndex).Name = Replace(StructureDescsList(LastDescIndex).Name, StringModule.Virgolette(), "")
                        StructureDescsList(LastDescIndex).Name = StructureDescsList(LastDescIndex).Name.Trim
                    End If
                    StructureDescsList(LastDescIndex).StartLine = IndexRow + 1
                ElseIf LastDescIndex >= 0 Then
                    ' Every non-marker row extends the current section, so EndLine ends up on the
                    ' row before the next marker or on the last row of the file.
                    StructureDescsList(LastDescIndex).EndLine = IndexRow
                End If
            Next

        End Sub

        ''' <summary>
        ''' Writes the parsed arrays into the DataSet and needs a successful
        ''' Leggi_descrittore_DA_FILE first. CodiceDescrittore becomes the CalibrationTypes ID, and
        ''' NomeDescrittore, normalised with the same function, becomes every object's
        ''' CalibrationTypeID, so ImportaDescrittore passes the same name in both forms.
        ''' </summary>
        Public Function ImportaElementiDescrittore_OnlyData(ByVal CodiceDescrittore As String, ByVal NomeDescrittore As String, ByVal Categoria As LandaVik.LorneNex.SoftwareCategory, ChiediPrefisso As Boolean) As Boolean

            Dim Er_Trovato As Boolean
            Dim ConLabel As Boolean

            ' Keeps the first FactoryName written, which becomes the FactoryName of the
            ' CalibrationTypes row at the end.
            Dim PrefissobMemorizzato As String = ""
            Dim FactoryName As String = ""
            Dim NomeTabella As String = ""
            Dim ScalingBp1 As String = ""
            Dim ScalingBp2 As String = ""
            Dim ScalingBp3 As String = ""
            Dim GruppoOld As String
            Dim QhN As Int32
            Dim gestisciprefisso As String = ""


            If (ChiediPrefisso) Then
                Dim nessun_parametro() As String = {}
                ' The prefix may contain only letters, digits, "-", "_" and "."; it is prepended
                ' to every FactoryName below, and a cancelled prompt (Er_Trovato) ends the import
                ' before anything is written.
                gestisciprefisso = IxdeLioSharedFunctionsModule.Filtered_Gestione_InputBox(Sharedvars, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, 3, nessun_parametro, "", "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890-_.", Er_Trovato, False)

                If Er_Trovato Then Return False

            End If
            Dim toAdd As New ZenbeDor.FieldToAdd()

            'faccio un ciclo in cui scrivo tutti i gruppi dentro la tabella dei gruppi
            QhN = 0

            ' Writes each group with its normalised level-1 name as ID and levels 1 and 2 as
            ' VarNameL0 and VarNameL1, stopping at the first empty level; an ID already present is
            ' not inserted again.
            For i As Int32 = 1 To NumeroGruppi

                toAdd = New ZenbeDor.FieldToAdd()
                Dim GroupID = StringModule.DesNormalizzaNomeC(DescrizioneInumero(i).nome(1))
                toAdd.Add("ID", GroupID, "")
                toAdd.Add("Visible", DescrizioneInumero(i).GroupISVisible, "")

                For QsN As Int32 = 1 To 2
                    If DescrizioneInumero(i).nome(QsN) = "" Then
                        Exit For
                    End If
                    toAdd.Add("VarNameL" & Trim(Str(QsN - 1)), DescrizioneInumero(i).nome(QsN), "")
                Next

                Localdevice.InsertRowAndReturnFalsIfRowWithTheSameIDAlreadyExists("Groups", "ID", TypeCode.String, GroupID, toAdd)

                QhN = QhN + 1

            Next

            ' Only types below 30 and type 50 become rows; 30, 51, 52 and the other codes from 31
            ' up are read for the layout only.
            For I As Int32 = 1 To NumeroOggetti

                toAdd = New ZenbeDor.FieldToAdd()

                If (DESCRIZIONE(I).tipo < 30 Or DESCRIZIONE(I).tipo = 50) Then
                    For QsN As Int32 = 1 To 2
                        If DESCRIZIONE(I).DescrizioneOggetto(QsN) = "" Then
                            Exit For
                        Else
                            'aggiungo la descrizione della variabile al dataset
                            toAdd.Add("DescL" & Trim(Str(QsN - 1)), DESCRIZIONE(I).DescrizioneOggetto(QsN), "")
                        End If
                    Next

                    toAdd.Add("CalibrationTypeID", StringModule.DesNormalizzaNomeC(NomeDescrittore), "")

                    'inserisco i gruppi separati da ;
                    GruppoOld = ""
                    ' Joins the group IDs from index 1 with ";", so groups A and B give "A;B";
                    ' index 0 of groupNList is the placeholder and is skipped.
                    For ind_gr As Int32 = 1 To UBound(DESCRIZIONE(I).groupNList)
                        If ind_gr > 1 Then
                            GruppoOld = GruppoOld & ";"
                        End If
                        GruppoOld = GruppoOld & StringModule.DesNormalizzaNomeC(DescrizioneInumero(DESCRIZIONE(I).groupNList(ind_gr)).nome(1))
                    Next
                    toAdd.Add("GroupID", GruppoOld, "")

                    toAdd.Add("Type", DESCRIZIONE(I).tipo, "")

                    ' Codes 12..19 and 22..29 become CalibrationLimits rows keyed by their type
                    ' code; every other code becomes a value, curve, map or cuboid row.
                    Select Case DESCRIZIONE(I).tipo
                        Case 12 To 19, 22 To 29

                            'limiti
                            toAdd.Add("ID", DESCRIZIONE(I).tipo, "")
                            ' Limit rows store the single-value size as NByte, 2 or 1, not the
                            ' field length.
                            toAdd.Add("NByte", DESCRIZIONE(I).BytesSingolaVar, "")
                            ' An upper code (above 20) points at the second half of the shared
                            ' field: code 22 at internal byte 40 with length 4 gets offset 39 + 2
                            ' = 41, while its partner 12 gets 39.
                            If DESCRIZIONE(I).tipo > 20 Then
                                toAdd.Add("OffsetByte", (DESCRIZIONE(I).byte_inizio.QByte - 1) + DESCRIZIONE(I).lunghezza_in_bytes.QByte / 2, "")
                            Else
                                toAdd.Add("OffsetByte", DESCRIZIONE(I).byte_inizio.QByte - 1, "")
                            End If

                            FactoryName = gestisciprefisso + DESCRIZIONE(I).riga(2).VarName
                            toAdd.Add("FactoryName", FactoryName, "")
                            If PrefissobMemorizzato = "" Then
                                PrefissobMemorizzato = FactoryName
                            End If

                            For QsN As Int32 = 1 To 2
                                toAdd.Add("VarNameL" & Trim(Str(QsN - 1)), FactoryName, "")
                            Next

                            toAdd.Add("MinEdit", DESCRIZIONE(I).riga(3).ParaDes1, "")
                            toAdd.Add("MaxEdit", DESCRIZIONE(I).riga(3).ParaDes2, "")
                            toAdd.Add("XD1", DESCRIZIONE(I).riga(3).ParaDes3, "")
                            toAdd.Add("XD2", DESCRIZIONE(I).riga(3).ParaDes4, "")
                            toAdd.Add("ZN1", DESCRIZIONE(I).riga(4).ParaDes1, "")
                            toAdd.Add("ZN2", DESCRIZIONE(I).riga(4).ParaDes2, "")

                            ' Codes 12, 13, 22 and 23 are shown as integers, 14..19 and 24..29
                            ' with up to three decimals.
                            Dim formatto = ""
                            Select Case DESCRIZIONE(I).tipo
                                Case 12, 13, 22, 23
                                    formatto = "0"
                                Case 14, 15, 16, 17, 18, 19, 24, 25, 26, 27, 28, 29
                                    formatto = "0.###"
                            End Select

                            toAdd.Add("Format", formatto, "")
                            toAdd.Add("Unit", DESCRIZIONE(I).Unita, "")

                        Case Else
                            toAdd.Add("NByte", DESCRIZIONE(I).lunghezza_in_bytes.QByte, "")
                            toAdd.Add("NBit", DESCRIZIONE(I).lunghezza_in_bytes.QBit, "")
                            toAdd.Add("NByteSingleValue", DESCRIZIONE(I).BytesSingolaVar, "")
                            ' Internal offsets start at byte 1; the DataSet stores 0-based
                            ' offsets.
                            toAdd.Add("OffsetByte", DESCRIZIONE(I).byte_inizio.QByte - 1, "")
                            toAdd.Add("OffsetBit", DESCRIZIONE(I).byte_inizio.QBit, "")
                            toAdd.Add("Signed", DESCRIZIONE(I).Signed, "")

                            toAdd.Add("Var_Unit", DESCRIZIONE(I).Unita, "")

                            Select Case DESCRIZIONE(I).tipo
                                Case 2, 4, 7
                                    ConLabel = True
                                    FactoryName = gestisciprefisso + DESCRIZIONE(I).riga(1).VarName
                                    ' When CheckDev is true, a curve name longer than one
                                    ' character and not ending in "]" gets "[0]", so MAPX becomes
                                    ' MAPX[0].
                                    If CommonModuleAC.CheckDev() AndAlso Len(FactoryName) > 1 AndAlso Right(FactoryName, 1) <> "]" Then
                                        FactoryName = FactoryName & "[0]"
                                    End If

                                    If PrefissobMemorizzato = "" Then
                                        PrefissobMemorizzato = FactoryName
                                    End If
                                    toAdd.Add("FactoryName", FactoryName, "")

                                    For QsN As Int32 = 1 To 2
                                        toAdd.Add("VarNameL" & Trim(Str(QsN - 1)), FactoryName, "")
                                    Next

                                    Dim ISEquispaced As Boolean

                                    If DESCRIZIONE(I).tipo = 2 Then
                                        ISEquispaced = DESCRIZIONE(I).riga(1).ParaDes1 > 0
                                    Else
                                        ISEquispaced = False
                                    End If

                                    ' Breakpoint scaling is resolved before the variable scaling;
                                    ' RicavaScalingID also sets Equispaziato, which its later
                                    ' calls read.
                                    ScalingBp1 = RicavaScalingID(I, 3)
                                    toAdd.Add("EquiSpaced", ISEquispaced, "")
                                    NomeTabella = "CalibrationCurves"

                                ' Types 5 and 8 are never three-dimensional, since the parse sets
                                ' ThreeD_type False for them, so they always go to
                                ' CalibrationMaps.
                                Case 5, 8
                                    ConLabel = True

                                    ' Three-dimensional objects get an empty FactoryName and empty
                                    ' VarNameL0/L1.
                                    If (DESCRIZIONE(I).ThreeD_type = True) Then
                                        FactoryName = ""
                                    Else
                                        FactoryName = gestisciprefisso + DESCRIZIONE(I).riga(1).VarName
                                        If CommonModuleAC.CheckDev() AndAlso Len(FactoryName) > 1 AndAlso Right(FactoryName, 1) <> "]" Then
                                            FactoryName = FactoryName & "[0]"
                                        End If
                                    End If

                                    If PrefissobMemorizzato = "" Then
                                        PrefissobMemorizzato = FactoryName
                                    End If
                                    toAdd.Add("FactoryName", FactoryName, "")
                                    For QsN As Int32 = 1 To 2
                                        toAdd.Add("VarNameL" & Trim(Str(QsN - 1)), FactoryName, "")
                                    Next

                                    Dim ISEquispaced As Boolean = False
                                    toAdd.Add("EquiSpaced", ISEquispaced, "")
                                    ScalingBp1 = RicavaScalingID(I, 3)
                                    ScalingBp2 = RicavaScalingID(I, 4)

                                    If DESCRIZIONE(I).ThreeD_type Then
                                        NomeTabella = "CalibrationCuboids"
                                        ScalingBp3 = RicavaScalingID(I, 1)
                                    Else
                                        NomeTabella = "CalibrationMaps"
                                    End If

                                Case 3
                                    ConLabel = True

                                    If (DESCRIZIONE(I).ThreeD_type = True) Then
                                        FactoryName = ""
                                    Else
                                        FactoryName = gestisciprefisso + DESCRIZIONE(I).riga(1).VarName
                                        If CommonModuleAC.CheckDev() AndAlso Len(FactoryName) > 1 AndAlso Right(FactoryName, 1) <> "]" Then
                                            FactoryName = FactoryName & "[0]"
                                        End If
                                    End If

                                    If PrefissobMemorizzato = "" Then
                                        PrefissobMemorizzato = FactoryName
                                    End If
                                    toAdd.Add("FactoryName", FactoryName, "")

                                    For QsN As Int32 = 1 To 2
                                        toAdd.Add("VarNameL" & Trim(Str(QsN - 1)), FactoryName, "")
                                    Next

                                    ' Type 3 breakpoints are equispaced only in layout mode 2, the
                                    ' mode that stores no axes.
                                    Dim ISEquispaced As Boolean = (DESCRIZIONE(I).riga(1).TMP_PRO_DES_ParaDes0 = 2)
                                    toAdd.Add("EquiSpaced", ISEquispaced, "")

                                    ScalingBp1 = RicavaScalingID(I, 3)
                                    ScalingBp2 = RicavaScalingID(I, 4)
                                    If DESCRIZIONE(I).ThreeD_type Then
                                        NomeTabella = "CalibrationCuboids"
                                        ScalingBp3 = RicavaScalingID(I, 1)
                                    Else
                                        NomeTabella = "CalibrationMaps"
                                    End If
                                ' Every other type is a single value named from row 2 without
                                ' labels, stored in CalibrationValues.
                                Case Else
                                    ConLabel = False
                                    FactoryName = gestisciprefisso & DESCRIZIONE(I).riga(2).VarName

                                    If PrefissobMemorizzato = "" Then
                                        PrefissobMemorizzato = FactoryName
                                    End If
                                    toAdd.Add("FactoryName", FactoryName, "")
                                    For QsN As Int32 = 1 To 2
                                        toAdd.Add("VarNameL" & Trim(Str(QsN - 1)), FactoryName, "")
                                    Next

                                    NomeTabella = "CalibrationValues"

                            End Select

                            'sistemazione dello scaling dei breakpoint
                            Select Case DESCRIZIONE(I).tipo
                                ' Curves have one breakpoint axis from row 3; maps add row 4, and
                                ' cuboids a third axis from row 1, each with its own scaling,
                                ' range and breakpoint count.
                                Case 2, 4, 7
                                    SistemoLimiteSuUnaRigaDelTMPDES(toAdd, I, 3, "BreakPoint1_", DESCRIZIONE(I).riga(3).VarName, ScalingBp1, True)

                                    toAdd.Add("BreakPoint1_Count", DESCRIZIONE(I).riga(3).TMP_PRO_DES_ParaDes0, "")

                                Case 3, 5, 8
                                    SistemoLimiteSuUnaRigaDelTMPDES(toAdd, I, 3, "BreakPoint1_", DESCRIZIONE(I).riga(3).VarName, ScalingBp1, True)

                                    toAdd.Add("BreakPoint1_Count", DESCRIZIONE(I).riga(3).TMP_PRO_DES_ParaDes0, "")

                                    SistemoLimiteSuUnaRigaDelTMPDES(toAdd, I, 4, "BreakPoint2_", DESCRIZIONE(I).riga(4).VarName, ScalingBp2, True)

                                    toAdd.Add("BreakPoint2_Count", DESCRIZIONE(I).riga(4).TMP_PRO_DES_ParaDes0, "")

                                    'se il descrittore e' 3d inserisco la "ultima dimensione"
                                    If (DESCRIZIONE(I).ThreeD_type) Then
                                        SistemoLimiteSuUnaRigaDelTMPDES(toAdd, I, 1, "BreakPoint3_", DESCRIZIONE(I).riga(1).VarName, ScalingBp3, True)
                                    End If

                            End Select

                    End Select

                    Dim Variablescalingid As String
                    Variablescalingid = RicavaScalingID(I, 2)

                    ' Row 2 always describes the stored values; its label is written only for
                    ' curves, maps and cuboids (ConLabel).
                    SistemoLimiteSuUnaRigaDelTMPDES(toAdd, I, 2, "Var_", DESCRIZIONE(I).riga(2).VarName, Variablescalingid, ConLabel)

                    Select Case DESCRIZIONE(I).tipo
                        Case 12 To 19, 22 To 29
                            Localdevice.InsertRowAndReturnFalsIfRowWithTheSameIDAlreadyExists("CalibrationLimits", "", TypeCode.String, "", toAdd)
                        Case Else
                            Localdevice.InsertRowAndReturnFalsIfRowWithTheSameIDAlreadyExists(NomeTabella, "", TypeCode.String, "", toAdd)
                    End Select

                End If

                QhN = QhN + 1

            Next I

            toAdd = New ZenbeDor.FieldToAdd()
            toAdd.Add("ID", CodiceDescrittore, "")
            toAdd.Add("FactoryName", PrefissobMemorizzato, "")
            toAdd.Add("Category", Categoria, "")
            ' The CalibrationTypes row is written last, even when no object produced a row.
            Localdevice.InsertRowAndReturnFalsIfRowWithTheSameIDAlreadyExists("CalibrationTypes", "", TypeCode.String, "", toAdd)

            Return True


        End Function

        ''' <summary>
        ''' restituisce lo scaling id della riga indicata dell'oggetto, creandolo se non esiste
        ''' </summary>
        Private Function RicavaScalingID(ByVal indice_oggetto As Int32, ByVal indriga As Int32) As String

            Dim limite_id As String
            Dim aggancio As Int32
            Dim correzione_equispaziato As Int32 = 0
            Dim numero_bp As Int32 = 0
            Dim tipo_scala As Int32
            Dim Par1 As Double = 0
            Dim Par2 As Double = 0
            Dim Par3 As Double = 0
            Dim Par4 As Double = 0

            ' Type 2 is equispaced when row 1 field 1 is above 0, and for its breakpoint row (3)
            ' that field selects the range correction: 1 and 2 shorten the range by one step and
            ' carry the breakpoint count, while 3 applies no correction.
            If (DESCRIZIONE(indice_oggetto).tipo = 2) Then
                DESCRIZIONE(indice_oggetto).Equispaziato = (DESCRIZIONE(indice_oggetto).riga(1).ParaDes1 > 0)
                If indriga = 3 Then
                    correzione_equispaziato = CInt(DESCRIZIONE(indice_oggetto).riga(1).ParaDes1)
                    If correzione_equispaziato = 3 Then
                        correzione_equispaziato = 0
                    Else
                        numero_bp = DESCRIZIONE(indice_oggetto).riga(3).TMP_PRO_DES_ParaDes0
                    End If
                End If
            ElseIf (DESCRIZIONE(indice_oggetto).tipo = 3) Then
                ' Type 3 is equispaced only in layout mode 2 and never uses a correction.
                DESCRIZIONE(indice_oggetto).Equispaziato = (DESCRIZIONE(indice_oggetto).riga(1).TMP_PRO_DES_ParaDes0 = 2)
            End If

            'calcolo la funzione di conversione
            Dim G1, M1, G2, M2 As Double
            Dim ide_LimeVar As Double

            ' An absolute row makes a direct scaling (kind 1) from its own fields, ordered G1, O1,
            ' G2, O2 for (G1·p + O1) / (G2·p + O2).
            If (DESCRIZIONE(indice_oggetto).riga(indriga).Assoluto) Then

                tipo_scala = 1
                limite_id = ""
                aggancio = 0

                Par1 = DESCRIZIONE(indice_oggetto).riga(indriga).ParaDes1
                Par2 = DESCRIZIONE(indice_oggetto).riga(indriga).ParaDes2
                Par3 = DESCRIZIONE(indice_oggetto).riga(indriga).ParaDes3
                Par4 = DESCRIZIONE(indice_oggetto).riga(indriga).ParaDes4

                'per i breakpoint equispaziati ricalcolo la scala
                If (DESCRIZIONE(indice_oggetto).Equispaziato AndAlso (indriga = 3 Or indriga = 4)) Then

                    ' Equispaced axes are refitted to a line over raw 0..255 between the converted
                    ' endpoints; with endpoints 0 and 100 and 4 breakpoints the step is 25, so
                    ' mode 1 gives 25..100 (G1 = 75/255, O1 = 25) and mode 2 gives 0..75.
                    Select Case correzione_equispaziato
                        Case 0
                            ' CalcolaGuadagnoOffset returns gain, offset, denominator gain and
                            ' denominator offset in its last four arguments, here G1, G2, M1, M2,
                            ' so Par1..Par4 come back in the G1, O1, G2, O2 order.
                            Call CalcolaGuadagnoOffset(0, 255, ValoreConvertito(0UL, Par1, Par2, Par3, Par4, 1, False), ValoreConvertito(255UL, Par1, Par2, Par3, Par4, 1, False), G1, G2, M1, M2)
                            Par1 = G1
                            Par2 = G2
                            Par3 = M1
                            Par4 = M2

                        Case 1

                            ide_LimeVar = (ValoreConvertito(255UL, Par1, Par2, Par3, Par4, 1, False) - ValoreConvertito(0UL, Par1, Par2, Par3, Par4, 1, False)) / DESCRIZIONE(indice_oggetto).riga(indriga).TMP_PRO_DES_ParaDes0

                            Call CalcolaGuadagnoOffset(0, 255, ValoreConvertito(0UL, Par1, Par2, Par3, Par4, 1, False) + ide_LimeVar, ValoreConvertito(255UL, Par1, Par2, Par3, Par4, 1, False), G1, G2, M1, M2)
                            Par1 = G1
                            Par2 = G2
                            Par3 = M1
                            Par4 = M2

                        Case 2

                            ide_LimeVar = (ValoreConvertito(255UL, Par1, Par2, Par3, Par4, 1, False) - ValoreConvertito(0UL, Par1, Par2, Par3, Par4, 1, False)) / DESCRIZIONE(indice_oggetto).riga(indriga).TMP_PRO_DES_ParaDes0

                            Call CalcolaGuadagnoOffset(0, 255, ValoreConvertito(0UL, Par1, Par2, Par3, Par4, 1, False), ValoreConvertito(255UL, Par1, Par2, Par3, Par4, 1, False) - ide_LimeVar, G1, G2, M1, M2)
                            Par1 = G1
                            Par2 = G2
                            Par3 = M1
                            Par4 = M2

                    End Select
                    ' The correction is already in the refitted coefficients, so the stored
                    ' scaling carries none.
                    correzione_equispaziato = 0

                End If
            Else
                ' A relative row makes a limit scaling (kind 2) holding the referenced limit
                ' object's type code and the attach mode; its coefficients stay 0, and
                ' CorreggiScale later replaces such scalings with direct ones built from limit
                ' values.
                tipo_scala = 2
                Dim indice_limite As Int32 = DESCRIZIONE(indice_oggetto).riga(indriga).indice_correlato
                limite_id = CStr(DESCRIZIONE(indice_limite).tipo)
                aggancio = DESCRIZIONE(indice_oggetto).riga(indriga).Tipo_di_aggancio_al_limite
            End If
            ' The ID returned for these parameters is what the callers store in the row's
            ' ScalingID field.
            Return ECTDeviceItemsManagement.ReturnExistingScalingIdOrCreateNewOne(Localdevice, "", limite_id, aggancio, correzione_equispaziato, numero_bp, tipo_scala, Par1, Par2, Par3, Par4)

        End Function



        ''' <summary>
        ''' Adds the prefixed fields for one row of an object: label, scaling ID, format, raw range,
        ''' edit range and reference channel. The scaling row must already exist, since the general
        ''' branch reads it back.
        ''' </summary>
        Private Sub SistemoLimiteSuUnaRigaDelTMPDES(ByRef campi As ZenbeDor.FieldToAdd, ByVal indice_oggetto As Int32, ByVal indriga As Int32, ByVal prefisso As String, ByVal etichetta As String, ByVal scaling_id As String, Optional ByVal con_label As Boolean = True)

            If con_label Then campi.Add(prefisso & "Label", etichetta, "")

            campi.Add(prefisso & "ScalingID", scaling_id, "")

            Dim formato As String = ""

            Select Case DESCRIZIONE(indice_oggetto).tipo

                ' Fixed-length variables get one "#" per byte, so 5 bytes give "#####".
                Case 50, 6
                    'variabile con lunghezza predefinita
                    formato = ""
                    formato = formato.PadLeft(DESCRIZIONE(indice_oggetto).lunghezza_in_bytes.QByte, "#"c)

                Case 12, 13, 14, 15, 16, 17, 18, 19, 22, 23, 24, 25, 26, 27, 28, 29
                    Select Case DESCRIZIONE(indice_oggetto).tipo
                        Case 12, 13, 22, 23
                            formato = "0"
                        Case 14, 15, 16, 17, 18, 19, 24, 25, 26, 27, 28, 29
                            formato = "0.###"
                    End Select
                Case Else
                    formato = "0.###"
                    Dim righe_scala As System.Data.DataRow()

                    ' For other types the stored scaling decides: a limit scaling tied to code 12
                    ' or 13 shows integers, and a direct scaling with any non-zero coefficient is
                    ' copied back into the row, so the raw range below uses the refitted
                    ' equispaced coefficients.
                    righe_scala = Localdevice.DeviceDataSet.Tables("CalibrationScalings").Select("ID='" + QuotaFiltro(scaling_id) + "'")

                    If righe_scala.Length > 0 Then

                        If CInt(righe_scala(0)("Type")) = 2 Then
                            If (CInt(righe_scala(0)("LimitType")) = 12 Or CInt(righe_scala(0)("LimitType")) = 13) Then
                                formato = "0"
                            End If

                        ElseIf CInt(righe_scala(0)("Type")) = 1 Then
                            Dim G1 As Double = CDbl(righe_scala(0)("G1"))
                            Dim O1 As Double = CDbl(righe_scala(0)("O1"))
                            Dim G2 As Double = CDbl(righe_scala(0)("G2"))
                            Dim O2 As Double = CDbl(righe_scala(0)("O2"))
                            ' All four coefficients at 0 leave the row as parsed.
                            If (G1 <> 0) Or (O1 <> 0) Or (G2 <> 0) Or (O2 <> 0) Then
                                DESCRIZIONE(indice_oggetto).riga(indriga).ParaDes1 = G1
                                DESCRIZIONE(indice_oggetto).riga(indriga).ParaDes3 = G2
                                DESCRIZIONE(indice_oggetto).riga(indriga).ParaDes2 = O1
                                DESCRIZIONE(indice_oggetto).riga(indriga).ParaDes4 = O2

                            End If

                        End If
                    End If

            End Select

            campi.Add(prefisso & "Format", formato, "")

            'ref min-max
            Dim RefMin As Double, RefMax As Double
            ' RigaMinMaxIngCalcolato returns the engineering range of the raw span for the
            ' object's size and sign.
            DESCRIZIONE(indice_oggetto).riga(indriga).RigaMinMaxIngCalcolato(DESCRIZIONE(indice_oggetto).BytesSingolaVar, DESCRIZIONE(indice_oggetto).lunghezza_in_bytes, DESCRIZIONE(indice_oggetto).Signed, DESCRIZIONE(indice_oggetto).FloatValue, RefMin, RefMax)

            campi.Add(prefisso & "Min", RefMin, "")
            campi.Add(prefisso & "Max", RefMax, "")

            'edit min-max
            campi.Add(prefisso & "MinEdit", DESCRIZIONE(indice_oggetto).riga(indriga).MinEdit, "")
            campi.Add(prefisso & "MaxEdit", DESCRIZIONE(indice_oggetto).riga(indriga).MaxEdit, "")

            Dim tmp_reference_channel_code As String
            ' A reference channel of "-1" is stored as empty.
            If Trim(DESCRIZIONE(indice_oggetto).riga(indriga).ReferenceChannelStatTabOFactoryName) = "-1" Then
                tmp_reference_channel_code = ""
            Else
                tmp_reference_channel_code = Trim(DESCRIZIONE(indice_oggetto).riga(indriga).ReferenceChannelStatTabOFactoryName)
            End If
            campi.Add(prefisso & "ReferenceChannel", tmp_reference_channel_code, "")

        End Sub

        ''' <summary>
        ''' calcola guadagno e offset della retta che passa per i due punti
        ''' </summary>
        Private Sub CalcolaGuadagnoOffset(ByVal x_min As Int64, ByVal x_max As Int64, ByVal y_min As Double, ByVal y_max As Double, ByRef G1 As Double, ByRef O1 As Double, ByRef G2 As Double, ByRef O2 As Double)
            ' Starts from the identity (G1 = 1, O1 = 0, G2 = 0, O2 = 1), which is kept when either
            ' span is 0.
            G1 = 1
            O1 = 0
            G2 = 0
            O2 = 1
            Dim d2 As Double = y_max - y_min
            If (d2 <> 0) Then
                Dim d1 As Double = x_max - x_min
                If (d1 <> 0) Then
                    G2 = 0
                    O2 = 1
                    G1 = d2 / d1
                    ' The offset is y_min, the line's value at x = 0; every call here passes x_min
                    ' 0. For x 0..255 and y 10..265, G1 = 1 and O1 = 10.
                    O1 = y_min
                End If
            End If
        End Sub

        ''' <summary>
        ''' Appends the tokens of one CSV line: start and length as byte.bit, FactoryName, up to two
        ''' descriptions with " [unit]", and up to two display identifiers, separated by ";".
        ''' </summary>
        Public Sub CreaStringheOggettoCVS(ByVal StringaGlobale As Generic.List(Of String), ByVal Oggetto As OggettoDescrittoreClassFromDatabase)
            StringaGlobale.Add(Oggetto.byte_inizio.QByte & "." & Oggetto.byte_inizio.QBit)
            StringaGlobale.Add(";")
            StringaGlobale.Add(Oggetto.lunghezza_in_bytes.QByte & "." & Oggetto.lunghezza_in_bytes.QBit)
            StringaGlobale.Add(";")
            StringaGlobale.Add(Oggetto.FactoryName)
            StringaGlobale.Add(";")
            Dim s3 As Integer = 0
            ' Blank descriptions and identifiers are omitted with their separator, and ";" inside
            ' texts becomes a space; for start 10.0, length 2.0, name V, description Speed with
            ' unit rpm and identifier X, the line is 10.0;2.0;V;Speed [rpm];X.
            Do
                If (Trim(Oggetto.DescrizioneOggetto(s3 + 1)) <> "") Then
                    Dim fraparentesi As String
                    If Oggetto.Unita <> "" Then
                        fraparentesi = " [" & Oggetto.Unita & "]"
                    Else
                        fraparentesi = ""
                    End If
                    StringaGlobale.Add(Replace(Oggetto.DescrizioneOggetto(s3 + 1) & fraparentesi, ";", " "))
                    StringaGlobale.Add(";")
                End If
                s3 = s3 + 1
            Loop While s3 <= 1
            Dim w As Integer = 0
            Do
                If (Trim(Oggetto.DisplayIdentifierOggetto(w + 1)) <> "") Then
                    StringaGlobale.Add(Replace(Oggetto.DisplayIdentifierOggetto(w + 1), ";", " "))
                    StringaGlobale.Add(";")
                End If
                w = w + 1
            Loop While w <= 1
            ' Removes the separator after the last field before the line break is added.
            StringaGlobale.RemoveAt(StringaGlobale.Count - 1)
            StringaGlobale.Add(vbCrLf)

        End Sub

        ''' <summary>
        ''' Derives a linear scaling over raw 0..255 from actual limits; G2 and O2 are always 0 and
        ''' 1, and a LimitMode outside 0..2 leaves the ByRef coefficients untouched.
        ''' </summary>
        Public Sub RicalcolaScala(ByVal LimiteMin As Double, ByVal LimiteMax As Double, ByVal LimitMode As Integer, ByVal RangeCorrectionModeForEquiSpacedBP As Integer, ByVal EquiSpacedBPCount As Int32, ByRef G1 As Double, ByRef O1 As Double, ByRef G2 As Double, ByRef O2 As Double)
            Dim diff, corr, inizio_scala As Double

            Select Case LimitMode  'modo_limite
                Case 0
                    diff = LimiteMax - LimiteMin
                    inizio_scala = LimiteMin
                    ' Correction modes shorten the span by span / (n + 1), and mode 1 also moves
                    ' the start up. Min 100, max 355, mode 1, 4 breakpoints: span 255, step 51,
                    ' span 204, start 151, G1 = 0.8, O1 = 151.
                    Select Case RangeCorrectionModeForEquiSpacedBP 'correzione_equispaziato
                        Case 1
                            corr = diff / (EquiSpacedBPCount + 1)
                            diff = diff - corr
                            inizio_scala = inizio_scala + corr
                        Case 2
                            corr = diff / (EquiSpacedBPCount + 1)
                            diff = diff - corr
                    End Select
                    G1 = diff / 255
                    O1 = inizio_scala
                    G2 = 0
                    O2 = 1
                ' Mode 1 measures the span from 0, matching attach mode 1 in
                ' Calcola_conv_da_padre.
                Case 1
                    diff = LimiteMax - LimiteMin
                    inizio_scala = 0
                    Select Case RangeCorrectionModeForEquiSpacedBP 'correzione_equispaziato
                        Case 1
                            corr = diff / (EquiSpacedBPCount + 1)
                            diff = diff - corr
                            inizio_scala = inizio_scala + corr
                        Case 2
                            corr = diff / (EquiSpacedBPCount + 1)
                            diff = diff - corr
                    End Select
                    G1 = diff / 255
                    O1 = inizio_scala
                    G2 = 0
                    O2 = 1
                ' Mode 2 centres the span on 0 and divides by 256, as Calcola_conv_da_padre does;
                ' in this mode both corrections only shorten the span.
                Case 2
                    'relativo al padre
                    diff = LimiteMax - LimiteMin
                    Select Case RangeCorrectionModeForEquiSpacedBP 'correzione_equispaziato
                        Case 1
                            corr = diff / (EquiSpacedBPCount + 1)
                            diff = diff - corr
                        Case 2
                            corr = diff / (EquiSpacedBPCount + 1)
                            diff = diff - corr
                    End Select
                    inizio_scala = -(diff / 2)
                    G1 = diff / 256
                    O1 = inizio_scala
                    G2 = 0
                    O2 = 1
            End Select
        End Sub

        ''' <summary>
        ''' For every limit scaling (Type 2) tied to IDE_LIMITE that this descriptor's rows use,
        ''' adds a direct scaling computed from the given limits, repoints those rows to it and
        ''' recalculates their ranges; unused limit scalings and the old scaling rows stay.
        ''' </summary>
        Public Sub CorreggiScale(ByVal IDE_LIMITE As Int32, ByVal LimiteMin As Double, ByVal LimiteMax As Double, ByVal NomeDescrittore As String)
            'se almeno una variabile usa questa scala creo una nuova scala
            Dim riga As DataRow
            Dim ScalingId As String
            Dim flag_Usata As Boolean
            Dim G1, o1, G2, o2 As Double

            ' The upper bound is fixed when the loop starts, so scalings added inside the loop are
            ' not visited.
            For ricerca_scala As Int32 = 0 To Localdevice.DeviceDataSet.Tables("CalibrationScalings").Rows.Count - 1
                riga = Localdevice.DeviceDataSet.Tables("CalibrationScalings").Rows(ricerca_scala)
                If CInt(riga("Type")) = 2 Then
                    If CInt(riga("LimitType")) = IDE_LIMITE Then
                        ScalingId = CStr(riga("ID"))

                        flag_Usata = False
                        ' Usage is checked table by table and stops at the first hit; only rows
                        ' whose CalibrationTypeID is NomeDescrittore count.
                        Dim righe_scelte_le__VALORI() As DataRow = Localdevice.DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID = '" + QuotaFiltro(NomeDescrittore) + "'")
                        For ricerca_valore_scala As Integer = 0 To righe_scelte_le__VALORI.Length - 1
                            If CStr(righe_scelte_le__VALORI(ricerca_valore_scala)("Var_ScalingID")) = ScalingId Then
                                flag_Usata = True
                                Exit For
                            End If
                        Next

                        'ciclo per determinare se la scala è usata in una curva
                        If flag_Usata = False Then
                            Dim righe_scelte_le_cURVE() As DataRow = Localdevice.DeviceDataSet.Tables("CalibrationCurves").Select("CalibrationTypeID = '" + QuotaFiltro(NomeDescrittore) + "'")
                            Dim curva As DataRow
                            For ricerca_valore_scala As Integer = 0 To righe_scelte_le_cURVE.Length - 1
                                curva = righe_scelte_le_cURVE(ricerca_valore_scala)

                                If CStr(curva("Var_ScalingID")) = ScalingId Then
                                    flag_Usata = True
                                    Exit For
                                End If
                                If CStr(curva("BreakPoint1_ScalingID")) = ScalingId Then
                                    flag_Usata = True
                                    Exit For
                                End If
                            Next
                        End If

                        'ciclo per determinare se la scala è usata in una mappa
                        If flag_Usata = False Then
                            Dim righe_scelte_le_MAPPE() As DataRow = Localdevice.DeviceDataSet.Tables("CalibrationMaps").Select("CalibrationTypeID = '" + QuotaFiltro(NomeDescrittore) + "'")
                            Dim mappa As DataRow
                            For ricerca_valore_scala As Integer = 0 To righe_scelte_le_MAPPE.Length - 1
                                mappa = righe_scelte_le_MAPPE(ricerca_valore_scala)
                                If CStr(mappa("Var_ScalingID")) = ScalingId Then
                                    flag_Usata = True
                                    Exit For
                                End If
                                If CStr(mappa("BreakPoint1_ScalingID")) = ScalingId Then
                                    flag_Usata = True
                                    Exit For
                                End If
                                If CStr(mappa("BreakPoint2_ScalingID")) = ScalingId Then
                                    flag_Usata = True
                                    Exit For
                                End If
                            Next
                        End If

                        'ciclo per determinare se la scala è usata in un cuboide
                        If flag_Usata = False Then
                            Dim righe_scelte_le_CUBOIDI() As DataRow = Localdevice.DeviceDataSet.Tables("CalibrationCuboids").Select("CalibrationTypeID = '" + QuotaFiltro(NomeDescrittore) + "'")
                            Dim cubiodo As DataRow
                            For ricerca_valore_scala As Integer = 0 To righe_scelte_le_CUBOIDI.Length - 1
                                cubiodo = righe_scelte_le_CUBOIDI(ricerca_valore_scala)
                                If CStr(cubiodo("Var_ScalingID")) = ScalingId Then
                                    flag_Usata = True
                                    Exit For
                                End If
                                If CStr(cubiodo("BreakPoint1_ScalingID")) = ScalingId Then
                                    flag_Usata = True
                                    Exit For
                                End If
                                If CStr(cubiodo("BreakPoint2_ScalingID")) = ScalingId Then
                                    flag_Usata = True
                                    Exit For
                                End If
                                If CStr(cubiodo("BreakPoint3_ScalingID")) = ScalingId Then
                                    flag_Usata = True
                                    Exit For
                                End If
                            Next
                        End If

                        If flag_Usata = True Then
                            'ricalcolo la scala e la aggiungo nel db
                            Dim x_modo_limite As Int32 = CInt(riga("LimitMode"))

                            ' The new coefficients use the limit mode and equispaced correction
                            ' stored on the old scaling.
                            RicalcolaScala(LimiteMin, LimiteMax, CInt(riga("LimitMode")), CInt(riga("RangeCorrectionModeForEquiSpacedBP")), CInt(riga("EquiSpacedBPCount")), G1, o1, G2, o2)
                            ' GetNewScalingsID supplies the ID for the new row added just below.
                            Dim nuovoId As String = ZenbeDor.GetNewScalingsID(Localdevice, 1, G1, o1, G2, o2, "", 0, 0, 0)

                            'inserisco questa scala nella tabella delle scale nel db
                            Dim rowScala As DataRow = Localdevice.DeviceDataSet.Tables("CalibrationScalings").NewRow
                            rowScala("ID") = nuovoId
                            rowScala("Type") = 1
                            rowScala("LimitType") = ""
                            rowScala("LimitMode") = 0
                            rowScala("RangeCorrectionModeForEquiSpacedBP") = 0
                            rowScala("EquiSpacedBPCount") = 0
                            rowScala("G1") = G1
                            rowScala("O1") = o1
                            rowScala("G2") = G2
                            rowScala("O2") = o2

                            Localdevice.DeviceDataSet.Tables("CalibrationScalings").Rows.Add(rowScala)

                            'cambio la scala nei valori
                            Dim righe_scelte_le__VALORI2() As DataRow = Localdevice.DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID = '" + QuotaFiltro(NomeDescrittore) + "'")
                            ' Every scaling reference of this descriptor's rows in all four tables
                            ' is switched, so no row of this descriptor keeps the relative
                            ' scaling.
                            For ricerca_valore_scala As Integer = 0 To righe_scelte_le__VALORI2.Length - 1
                                Dim valore As DataRow = righe_scelte_le__VALORI2(ricerca_valore_scala)
                                If CStr(valore("Var_ScalingID")) = ScalingId Then
                                    valore("Var_ScalingID") = nuovoId
                                End If
                            Next

                            'cambio la scala nelle curve
                            Dim righe_scelte_le_CURVE() As DataRow = Localdevice.DeviceDataSet.Tables("CalibrationCurves").Select("CalibrationTypeID = '" + QuotaFiltro(NomeDescrittore) + "'")
                            For ricerca_valore_scala As Integer = 0 To righe_scelte_le_CURVE.Length - 1
                                Dim curva As DataRow = righe_scelte_le_CURVE(ricerca_valore_scala)
                                If CStr(curva("Var_ScalingID")) = ScalingId Then
                                    curva("Var_ScalingID") = nuovoId
                                End If
                                If CStr(curva("BreakPoint1_ScalingID")) = ScalingId Then
                                    curva("BreakPoint1_ScalingID") = nuovoId
                                End If
                            Next

                            'cambio la scala nelle mappe
                            Dim righe_scelte_le_MAPPE2() As DataRow = Localdevice.DeviceDataSet.Tables("CalibrationMaps").Select("CalibrationTypeID = '" + QuotaFiltro(NomeDescrittore) + "'")
                            For ricerca_valore_scala As Integer = 0 To righe_scelte_le_MAPPE2.Length - 1
                                Dim curva As DataRow = righe_scelte_le_MAPPE2(ricerca_valore_scala)
                                If CStr(curva("Var_ScalingID")) = ScalingId Then
                                    curva("Var_ScalingID") = nuovoId
                                End If
                                If CStr(curva("BreakPoint1_ScalingID")) = ScalingId Then
                                    curva("BreakPoint1_ScalingID") = nuovoId
                                End If
                                If CStr(curva("BreakPoint2_ScalingID")) = ScalingId Then
                                    curva("BreakPoint2_ScalingID") = nuovoId
                                End If
                            Next

                            'cambio la scala nei cuboidi
                            Dim righe_scelte_le_CUBOIDI2() As DataRow = Localdevice.DeviceDataSet.Tables("CalibrationCuboids").Select("CalibrationTypeID = '" + QuotaFiltro(NomeDescrittore) + "'")
                            For ricerca_valore_scala As Integer = 0 To righe_scelte_le_CUBOIDI2.Length - 1
                                Dim curva As DataRow = righe_scelte_le_CUBOIDI2(ricerca_valore_scala)
                                If CStr(curva("Var_ScalingID")) = ScalingId Then
                                    curva("Var_ScalingID") = nuovoId
                                End If
                                If CStr(curva("BreakPoint1_ScalingID")) = ScalingId Then
                                    curva("BreakPoint1_ScalingID") = nuovoId
                                End If
                                If CStr(curva("BreakPoint2_ScalingID")) = ScalingId Then
                                    curva("BreakPoint2_ScalingID") = nuovoId
                                End If
                                If CStr(curva("BreakPoint3_ScalingID")) = ScalingId Then
                                    curva("BreakPoint3_ScalingID") = nuovoId
                                End If
                            Next

                            ' Recalculation uses the mode read before the new row was added, since
                            ' the new row stores mode 0.
                            RicalcolaIMinMaxDelleVariabiliConQuestaScala(rowScala, IDE_LIMITE, x_modo_limite)

                        End If
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Copies a limit row into CalibrationValues as a plain unsigned Type 1 variable with
        ''' identity scaling, so the limit stays editable as raw data after the limit rows are
        ''' deleted.
        ''' </summary>
        Public Sub AggiungiLimiteAiValori(ByVal rigaDtbLimite As System.Data.DataRow)
            Dim riga_aggiuntiva As DataRow = Localdevice.DeviceDataSet.Tables("CalibrationValues").NewRow
            riga_aggiuntiva("FactoryName") = rigaDtbLimite("FactoryName")
            riga_aggiuntiva("CalibrationTypeID") = rigaDtbLimite("CalibrationTypeID")
            riga_aggiuntiva("Address") = rigaDtbLimite("Address")
            riga_aggiuntiva("OffsetByte") = rigaDtbLimite("OffsetByte")
            riga_aggiuntiva("OffsetBit") = 0
            riga_aggiuntiva("GroupID") = rigaDtbLimite("GroupID")
            riga_aggiuntiva("Type") = 1
            riga_aggiuntiva("NByte") = rigaDtbLimite("NByte")
            riga_aggiuntiva("NByteSingleValue") = rigaDtbLimite("NByte")
            riga_aggiuntiva("NBit") = 0
            riga_aggiuntiva("Signed") = False
            riga_aggiuntiva("Exportable") = True
            riga_aggiuntiva("Open") = False
            riga_aggiuntiva("VarNameL0") = rigaDtbLimite("VarNameL0")
            riga_aggiuntiva("VarNameL1") = rigaDtbLimite("VarNameL1")
            riga_aggiuntiva("DescL0") = rigaDtbLimite("DescL0")
            riga_aggiuntiva("DescL1") = rigaDtbLimite("DescL1")
            riga_aggiuntiva("Var_ScalingID") = Localdevice.GetIdentityScaling()
            riga_aggiuntiva("Var_Format") = rigaDtbLimite("Format")
            riga_aggiuntiva("Var_Unit") = rigaDtbLimite("Unit")
            riga_aggiuntiva("Var_Min") = 0
            ' The range covers every raw value of the field: NByte 2 gives 0..65535.
            riga_aggiuntiva("Var_Max") = (256 ^ CDbl(rigaDtbLimite("NByte"))) - 1
            riga_aggiuntiva("Var_MinEdit") = 0
            riga_aggiuntiva("Var_MaxEdit") = (256 ^ CDbl(rigaDtbLimite("NByte"))) - 1

            Localdevice.DeviceDataSet.Tables("CalibrationValues").Rows.Add(riga_aggiuntiva)
            Localdevice.LogicallyDeclaredChangeFlag = True
        End Sub

        ''' <summary>
        ''' Scans rows of every descriptor, not only the active one, and recalculates each field
        ''' that references RigaScala and has no formula (FormulaID empty).
        ''' </summary>
        Public Sub RicalcolaIMinMaxDelleVariabiliConQuestaScala(ByVal RigaScala As System.Data.DataRow, ByVal ide_limite As Int32, ByVal modo_limite As Integer)
            For Each riga_coeffi As DataRow In Localdevice.DeviceDataSet.Tables("CalibrationValues").Rows
                If CStr(riga_coeffi("Var_ScalingID")) = CStr(RigaScala("ID")) And CStr(riga_coeffi("Var_FormulaID")) = "" Then
                    RicalcolaMinMaxUNAVariabileConQuestaScala(RigaScala, riga_coeffi, "Var_", ide_limite, modo_limite)
                End If
            Next

            For Each riga_curve As DataRow In Localdevice.DeviceDataSet.Tables("CalibrationCurves").Rows
                If CStr(riga_curve("Var_ScalingID")) = CStr(RigaScala("ID")) And CStr(riga_curve("Var_FormulaID")) = "" Then
                    RicalcolaMinMaxUNAVariabileConQuestaScala(RigaScala, riga_curve, "Var_", ide_limite, modo_limite)
                End If

                If CStr(riga_curve("BreakPoint1_ScalingID")) = CStr(RigaScala("ID")) And CStr(riga_curve("BreakPoint1_FormulaID")) = "" Then
                    RicalcolaMinMaxUNAVariabileConQuestaScala(RigaScala, riga_curve, "BreakPoint1_", ide_limite, modo_limite)
                End If
            Next

            For Each riga_mappe As DataRow In Localdevice.DeviceDataSet.Tables("CalibrationMaps").Rows
                If CStr(riga_mappe("Var_ScalingID")) = CStr(RigaScala("ID")) And CStr(riga_mappe("Var_FormulaID")) = "" Then
                    RicalcolaMinMaxUNAVariabileConQuestaScala(RigaScala, riga_mappe, "Var_", ide_limite, modo_limite)
                End If

                If CStr(riga_mappe("BreakPoint1_ScalingID")) = CStr(RigaScala("ID")) And CStr(riga_mappe("BreakPoint1_FormulaID")) = "" Then
                    RicalcolaMinMaxUNAVariabileConQuestaScala(RigaScala, riga_mappe, "BreakPoint1_", ide_limite, modo_limite)
                End If

                If CStr(riga_mappe("BreakPoint2_ScalingID")) = CStr(RigaScala("ID")) And CStr(riga_mappe("BreakPoint2_FormulaID")) = "" Then
                    RicalcolaMinMaxUNAVariabileConQuestaScala(RigaScala, riga_mappe, "BreakPoint2_", ide_limite, modo_limite)
                End If

            Next

            For Each riga_cuboidi As DataRow In Localdevice.DeviceDataSet.Tables("CalibrationCuboids").Rows
                If CStr(riga_cuboidi("Var_ScalingID")) = CStr(RigaScala("ID")) And CStr(riga_cuboidi("Var_FormulaID")) = "" Then
                    RicalcolaMinMaxUNAVariabileConQuestaScala(RigaScala, riga_cuboidi, "Var_", ide_limite, modo_limite)
                End If

                If CStr(riga_cuboidi("BreakPoint1_ScalingID")) = CStr(RigaScala("ID")) And CStr(riga_cuboidi("BreakPoint1_FormulaID")) = "" Then
                    RicalcolaMinMaxUNAVariabileConQuestaScala(RigaScala, riga_cuboidi, "BreakPoint1_", ide_limite, modo_limite)
                End If

                If CStr(riga_cuboidi("BreakPoint2_ScalingID")) = CStr(RigaScala("ID")) And CStr(riga_cuboidi("BreakPoint2_FormulaID")) = "" Then
                    RicalcolaMinMaxUNAVariabileConQuestaScala(RigaScala, riga_cuboidi, "BreakPoint2_", ide_limite, modo_limite)
                End If

                If CStr(riga_cuboidi("BreakPoint3_ScalingID")) = CStr(RigaScala("ID")) And CStr(riga_cuboidi("BreakPoint3_FormulaID")) = "" Then
                    RicalcolaMinMaxUNAVariabileConQuestaScala(RigaScala, riga_cuboidi, "BreakPoint3_", ide_limite, modo_limite)
                End If

            Next
        End Sub

        Public Sub RicalcolaMinMaxUNAVariabileConQuestaScala(ByVal rigascala As System.Data.DataRow, ByVal riga As DataRow, ByVal Prefisso As String, ByVal ide_limite As Int32, ByVal modo_limite As Integer)
            ' BeginEdit and EndEdit bracket the four writes so they are applied as one edit of the
            ' row.
            riga.BeginEdit()

            'determino minimo e massimo effettivi
            Dim minimo As Double
            Dim massimo As Double

            ' Raw range endpoints are 0 and 256^n - 1 converted with the scaling; for a signed
            ' one-byte value raw 255 is read as -1, so Max is the value at -1.
            minimo = ValoreConvertito(0UL, CDbl(rigascala("G1")), CDbl(rigascala("O1")), CDbl(rigascala("G2")), CDbl(rigascala("O2")), CInt(riga("NByteSingleValue")), CBool(riga("Signed")))
            riga(Prefisso & "Min") = minimo

            massimo = ValoreConvertito(CULng((256 ^ CInt(riga("NByteSingleValue"))) - 1), CDbl(rigascala("G1")), CDbl(rigascala("O1")), CDbl(rigascala("G2")), CDbl(rigascala("O2")), CInt(riga("NByteSingleValue")), CBool(riga("Signed")))
            riga(Prefisso & "Max") = massimo

            Dim ide_scala As String = CStr(rigascala("ID"))
            Dim Max_Tresh As Int32 = ide_limite
            Dim modo As Integer = modo_limite

            'discrimino i casi in funzione della modalita limite
            Dim X_MIN, X_MAX, X_MINRANGE, X_MAXRANGE As Double

            ' The upper limit value sits at the limit code and the lower at code + 10, as
            ' EliminaLimitiDescrittore stores them.
            X_MAXRANGE = ValoriLimite(Max_Tresh)
            X_MINRANGE = ValoriLimite(Max_Tresh + 10)

            'aggancio al limite massimo completo o parziale
            Select Case modo
                ' Mode 0 edits lower..upper, mode 1 0..(upper - lower), mode 2 ±(upper - lower) /
                ' 2; any other mode leaves both at 0.
                Case 0
                    X_MIN = X_MINRANGE
                    X_MAX = X_MAXRANGE

                Case 1
                    X_MIN = 0
                    X_MAX = X_MAXRANGE - X_MINRANGE

                Case 2
                    X_MIN = -(X_MAXRANGE - X_MINRANGE) / 2
                    X_MAX = (X_MAXRANGE - X_MINRANGE) / 2
            End Select

            ' A span under 0.001 means no usable limits, so the full converted range is used;
            ' otherwise the edit range is clipped to it. Converted range 0..255 with limits
            ' 100..300 in mode 0 gives 100..255.
            If Math.Abs(X_MAX - X_MIN) < 0.001 Then
                X_MIN = minimo
                X_MAX = massimo
            Else
                If minimo > X_MIN Then
                    X_MIN = minimo
                ElseIf Math.Abs(minimo - X_MIN) < 0.001 Then
                    X_MIN = minimo
                End If

                If massimo < X_MAX Then
                    X_MAX = massimo
                ElseIf Math.Abs(massimo - X_MAX) < 0.001 Then
                    X_MAX = massimo
                End If
            End If

            'aggiorno direttamente la riga
            riga(Prefisso & "MinEdit") = X_MIN
            riga(Prefisso & "MaxEdit") = X_MAX

            riga.EndEdit()

        End Sub

        Public Function ExportToCSV(ByVal CVSOutputFile As String) As Boolean
            ExportToCSV = False

            ' Works on cloned objects with starts shifted to 0-based offsets so they compare with
            ' the DataSet objects; slot 0 is left empty.
            Dim DESCRIZIONE_TEMP(UBound(DESCRIZIONE)) As OggettoDescrittoreClassProDesFile
            For icon As Int32 = 1 To UBound(DESCRIZIONE)
                DESCRIZIONE_TEMP(icon) = CType(DESCRIZIONE(icon).Clone(), OggettoDescrittoreClassProDesFile)
                DESCRIZIONE_TEMP(icon).byte_inizio.QByte = DESCRIZIONE_TEMP(icon).byte_inizio.QByte - 1
            Next icon

            Dim appo As String

            appo = FileModule.GetExtension(CVSOutputFile)
            Dim nome_desfilew = Localdevice.NomeDesAttivo

            Dim item_expt_OLD(-1) As OggettoDescrittoreClassFromDatabase
            Dim diagInfoitem_I_OLD(-1) As OggettoDescrittoreClassFromDatabase

            ' Fills item_expt_OLD with objects and diagInfoitem_I_OLD with diagnostic entries for
            ' the active descriptor name.
            Call ECTCalibrationMethods.RicavaOggettiSenzaBuchi(Localdevice.DeviceDataSet, item_expt_OLD, diagInfoitem_I_OLD, nome_desfilew, False, False, "", False)

            Dim descrizioni_valide, troppi_senza_gruppo, esporta As Boolean
            Dim conta_senza_gruppo As Int32
            Dim elenco_senza_gruppo As String = ""

            Dim nomi_validi As Boolean
            Dim troppi_nomi_con_spazi As Boolean
            Dim conta_nomi_con_spazi As Int32
            Dim elenco_nomi_con_spazi As String = ""

            Dim elenco_diagnostica As String = ""

            descrizioni_valide = True
            troppi_senza_gruppo = False
            conta_senza_gruppo = 0
            elenco_senza_gruppo = ""

            nomi_validi = True
            elenco_nomi_con_spazi = ""
            conta_nomi_con_spazi = 0
            troppi_nomi_con_spazi = False

            elenco_diagnostica = ""
            esporta = True

            ' Any diagnostic entry blocks the export; the message lists up to 40 names and then
            ' "...".
            For tell As Int32 = 0 To UBound(diagInfoitem_I_OLD)
                If tell < 40 Then
                    elenco_diagnostica = elenco_diagnostica & diagInfoitem_I_OLD(tell).FactoryName & vbCrLf
                ElseIf tell = 40 Then
                    elenco_diagnostica = elenco_diagnostica + "..." & vbCrLf
                End If
                esporta = False
            Next

            If Not esporta Then
                Dim messaggio34() As String = {vbCrLf + elenco_diagnostica}
                Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 34, messaggio34)
            End If

            'controllo le descrizioni, i gruppi e gli spazi nei nomi delle variabili
            If esporta Then
                For ind As Int32 = 1 To UBound(item_expt_OLD)
                    ' An object needs a first description and, unless it is type 50, 51 or 52, a
                    ' first group; up to 39 offending names are listed before "...".
                    If (Trim(item_expt_OLD(ind).DescrizioneOggetto(1)) = "") Or (item_expt_OLD(ind).tipo <> 50 And item_expt_OLD(ind).tipo <> 52 And item_expt_OLD(ind).tipo <> 51 And item_expt_OLD(ind).groupList(0) = "") Then
                        descrizioni_valide = False
                        conta_senza_gruppo = conta_senza_gruppo + 1
                        If conta_senza_gruppo < 40 Then
                            elenco_senza_gruppo = elenco_senza_gruppo & item_expt_OLD(ind).FactoryName & vbCrLf
                        Else
                            troppi_senza_gruppo = True
                        End If
                    End If
                    ' Variable names with spaces are collected from all four rows; if the user
                    ' agrees, spaces become underscores in the exported copies only, otherwise
                    ' nothing is written.
                    For b1 As Int32 = 1 To 4
                        If item_expt_OLD(ind).riga(b1).VarName.Contains(" ") Then
                            nomi_validi = False
                            conta_nomi_con_spazi += 1
                            If conta_nomi_con_spazi < 40 Then
                                elenco_nomi_con_spazi = elenco_nomi_con_spazi & item_expt_OLD(ind).riga(b1).VarName & vbCrLf
                            Else
                                troppi_nomi_con_spazi = True
                            End If
                        End If
                    Next
                Next

                If Not descrizioni_valide Then
                    If troppi_senza_gruppo Then
                        elenco_senza_gruppo = elenco_senza_gruppo + "..." & vbCrLf
                    End If
                    Dim messaggio33() As String = {vbCrLf + elenco_senza_gruppo}
                    Call CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 33, messaggio33)
                    esporta = False
                End If

                If Not nomi_validi Then
                    If troppi_nomi_con_spazi Then
                        elenco_nomi_con_spazi = elenco_nomi_con_spazi + "..." & vbCrLf
                    End If
                    Dim messaggio27() As String = {vbCrLf + elenco_nomi_con_spazi}
                    If CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.YesNo, 27, messaggio27) = MsgBoxResult.Yes Then
                        For ind As Int32 = 1 To UBound(item_expt_OLD)
                            For indexint As Integer = 1 To 4
                                If item_expt_OLD(ind).riga(indexint).VarName.Contains(" ") Then
                                    item_expt_OLD(ind).riga(indexint).VarName = item_expt_OLD(ind).riga(indexint).VarName.Replace(" ", "_")
                                End If
                            Next indexint
                        Next ind
                    Else
                        esporta = False
                    End If
                End If
            End If

            If esporta Then

                Dim righe_csv As New List(Of String)
                Dim testo_csv As String

                ' Starts at index 1, so element 0 of item_expt_OLD is not exported.
                For ind_item As Int32 = 1 To UBound(item_expt_OLD)

                    Dim i As Int32 = 0
                    ' An object is paired with the first parsed object that has the same start and
                    ' length in bytes and bits; when one is found its descriptions replace those
                    ' from the DataSet, otherwise the DataSet descriptions are kept.
                    For ires As Int32 = 1 To UBound(DESCRIZIONE_TEMP)
                        If DESCRIZIONE_TEMP(ires).byte_inizio.QByte = item_expt_OLD(ind_item).byte_inizio.QByte And DESCRIZIONE_TEMP(ires).byte_inizio.QBit = item_expt_OLD(ind_item).byte_inizio.QBit And DESCRIZIONE_TEMP(ires).lunghezza_in_bytes.QByte = item_expt_OLD(ind_item).lunghezza_in_bytes.QByte And DESCRIZIONE_TEMP(ires).lunghezza_in_bytes.QBit = item_expt_OLD(ind_item).lunghezza_in_bytes.QBit Then
                            i = ires
                            Exit For
                        End If
                    Next

                    If i > 0 Then
                        For ind_desc As Int32 = 0 To UBound(item_expt_OLD(ind_item).DescrizioneOggetto)
                            item_expt_OLD(ind_item).DescrizioneOggetto(ind_desc) = DESCRIZIONE_TEMP(i).DescrizioneOggetto(ind_desc)
                        Next
                    End If
                    CreaStringheOggettoCVS(righe_csv, item_expt_OLD(ind_item))
                Next

                testo_csv = StringModule.DaListaAStringaJoinWithNothing(righe_csv)

                Try
                    ' Writes UTF-8 (code page 65001), replacing any existing file; a write error
                    ' is swallowed and the result stays False.
                    My.Computer.FileSystem.WriteAllText(CVSOutputFile, testo_csv, False, System.Text.Encoding.GetEncoding(65001))

                    ExportToCSV = True
                Catch ex As Exception

                End Try

            End If

        End Function

        ''' <summary>
        ''' Parses one parameter row into oggetto.riga(indriga); the object held in DESCRIZIONE is
        ''' updated in place through the reference.
        ''' </summary>
        Private Sub LeggiRigaParametri(ByVal riga_testo As String, ByVal indriga As Int32, ByVal oggetto As OggettoDescrittoreClassProDesFile)
            Dim resto_riga As String = ""
            Dim gestion0, gestion1 As Boolean
            With oggetto

                ' "@" marks an absolute row; anything else, "#" included, is relative to a limit.
                If Left(riga_testo, 1) = "@" Then
                    .riga(indriga).Assoluto = True
                Else
                    .riga(indriga).Assoluto = False
                End If
                ' The first two characters (marker and separator) are dropped before the variable
                ' name.
                If (Len(riga_testo) > 2) Then
                    resto_riga = Right(riga_testo, Len(riga_testo) - 2)
                Else
                    resto_riga = ""
                End If
                Dim tmp0parsati_massimo(0) As String
                tmp0parsati_massimo = Split(resto_riga, " ")
                ' A first token of up to 20 characters is read as a fixed 20-column name field and
                ' the rest starts at column 21; a longer first token is taken whole.
                If Len(tmp0parsati_massimo(0)) <= 20 Then
                    .riga(indriga).VarName = Trim(Mid(resto_riga, 1, 20))
                    If Len(resto_riga) > 20 Then
                        resto_riga = Trim(Right(resto_riga, Len(resto_riga) - 20))
                    Else
                        resto_riga = ""
                    End If
                Else
                    .riga(indriga).VarName = tmp0parsati_massimo(0)
                    If Len(resto_riga) > Len(tmp0parsati_massimo(0)) Then
                        resto_riga = Trim(Right(resto_riga, Len(resto_riga) - Len(tmp0parsati_massimo(0))))
                    Else
                        resto_riga = ""
                    End If
                End If
                ' Spaces inside a fixed-width name become underscores.
                .riga(indriga).VarName = .riga(indriga).VarName.Replace(" ", "_")

                ' Collapses runs of spaces so Split gives one element per field.
                Do
                    resto_riga = resto_riga.Replace("  ", " ")

                Loop While resto_riga.Contains("  ")

                Dim d0parsati(0) As String


                ' Split on an empty remainder gives a single empty element, so ParaDes0 becomes 0
                ' and the other fields keep their values.
                d0parsati = Split(resto_riga, " ")

                ' Val reads the leading number with "." as decimal point whatever the culture, and
                ' text without a number gives 0.
                If d0parsati.Length >= 1 Then .riga(indriga).TMP_PRO_DES_ParaDes0 = CInt(Val(d0parsati(0)))

                If d0parsati.Length >= 2 Then .riga(indriga).ParaDes1 = Val(d0parsati(1))

                If d0parsati.Length >= 3 Then .riga(indriga).ParaDes2 = Val(d0parsati(2))

                If d0parsati.Length >= 4 Then .riga(indriga).ParaDes3 = Val(d0parsati(3))

                If d0parsati.Length >= 5 Then .riga(indriga).ParaDes4 = Val(d0parsati(4))

                ' For a relative row, field 4 also holds the attach mode used by
                ' Calcola_conv_da_padre and RicavaScalingID.
                If Not .riga(indriga).Assoluto And d0parsati.Length >= 5 Then

                    .riga(indriga).Tipo_di_aggancio_al_limite = CShort(Val(d0parsati(4)))
                End If

                ' Field 5 is the reference channel; when present but blank the previous value
                ' stays, and when missing it is cleared.
                If d0parsati.Length >= 6 Then
                    If Trim(d0parsati(5)) <> "" Then
                        .riga(indriga).ReferenceChannelStatTabOFactoryName = d0parsati(5)
                    End If
                Else
                    .riga(indriga).ReferenceChannelStatTabOFactoryName = ""
                End If

                If d0parsati.Length >= 7 Then
                    If Trim(d0parsati(6)) <> "" Then
                        .riga(indriga).MinEdit = Val(d0parsati(6))
                        gestion0 = True
                    End If
                End If

                If d0parsati.Length >= 8 Then
                    If Trim(d0parsati(7)) <> "" Then
                        .riga(indriga).MaxEdit = Val(d0parsati(7))
                        gestion1 = True
                    End If
                End If

                ' Explicit edit limits count only when both fields 6 and 7 are present and
                ' non-blank.
                .riga(indriga).MinMaxEditflag = gestion0 And gestion1
            End With
        End Sub

        ''' <summary>
        ''' converte il valore grezzo p con la funzione (G1 * p + O1) / (G2 * p + O2)
        ''' </summary>
        ''' <param name="p">valore grezzo</param>
        ''' <param name="n">dimensione della variabile in bytes (oltre 4 il risultato e' 0)</param>
        ''' <param name="segno">se true il valore grezzo viene interpretato con segno</param>
        Private Function ValoreConvertito(ByVal p As ULong, ByVal G1 As Double, ByVal O1 As Double, ByVal G2 As Double, ByVal O2 As Double, ByVal n As Integer, ByVal segno As Boolean) As Double
            Dim H2 As Double

            Dim d0 As Double

            ' Only sizes up to 4 bytes are converted; larger ones give 0.
            If n > 4 Then
                ValoreConvertito = 0
            Else
                H2 = p

                ' Signed raw values above half the range wrap to negatives: with n = 2, 65535
                ' becomes -1.
                If (segno AndAlso H2 > ((256 ^ n) / 2 - 1)) Then
                    H2 = H2 - (256 ^ n)
                End If

                ' With G1 = 2, O1 = 10, G2 = 0, O2 = 1, raw 5 gives (10 + 10) / 1 = 20.
                d0 = H2 * G2 + O2
                If d0 = 0 Then
                    'denominatore nullo: restituisco un infinito con il segno del numeratore
                    If Math.Sign((H2 * G1 + O1)) >= 0 Then
                        ' A zero denominator gives an infinity with the numerator's sign, positive
                        ' when the numerator is 0.
                        ValoreConvertito = Double.PositiveInfinity
                    Else
                        ValoreConvertito = Double.NegativeInfinity
                    End If

                Else
                    ValoreConvertito = (H2 * G1 + O1) / d0

                End If

            End If

        End Function

        ''' <summary>
        ''' Lets the user pick a table file of the given category, reads the active descriptor's
        ''' limit values from it, converts limit-relative scalings to direct ones and limit rows to
        ''' value rows, and finally deletes the limit rows.
        ''' </summary>
        Public Sub EliminaLimitiDescrittore(ByVal categoria As LandaVik.LorneNex.SoftwareCategory, ByVal NomeDescrittore As String)

            Dim path_destinazione(0) As String

            Dim sbuf() As Byte = {}

            Dim estensione As String
            Dim elenco_limiti As String

            Select Case categoria
                Case ECT_Consts.ECTFileCategoryTAB
                    estensione = ".TAB"
                Case ECT_Consts.ECTFileCategoryECF
                    estensione = ".ECF"
                Case ECT_Consts.ECTFileCategoryLRN
                    estensione = ".LRN"
                Case Else
                    estensione = ""
            End Select

' Cancelling the dialog ends the method; an empty or missing path opens the dialog again.
GETFILEAGAIN:
            If DialogModule.ApriFile(Sharedvars.CurrentForm, path_destinazione, IxdeLioSharedFunctionsModule.Determina_titolo_filedialog(Sharedvars, "OPEN_TAB_TITLE", "STANDARD_OPEN"), "", Right(estensione, 3), "", "", False) Then

                If UCase(path_destinazione(0)) <> "" Then
                    If File.Exists(path_destinazione(0)) Then
                        'se il file esiste allora procedo a caricare la corrispondente tabella
                        Dim data_read() As Byte = Nothing
                        Using dati_file As HybridData = New HybridData(path_destinazione(0))
                            data_read = dati_file.Buffer
                        End Using

                        ' The table bytes are converted into sbuf, which the limit offsets index
                        ' from 0.
                        ECTCalibrationMethods.ConvertiTabellaInArrayBase0(data_read, sbuf)
                        ' Starts from zero limit values, so each run uses only the values read
                        ' from this file.
                        ReDim ValoriLimite(30)
                        elenco_limiti = ""

                        ' Pass 0 only computes the values and lists them for confirmation; pass 1
                        ' recomputes them, rewrites scalings and adds the value rows. Answering No
                        ' after pass 0 leaves the DataSet unchanged.
                        For passo As Int32 = 0 To 1
                            For ind_riga As Int32 = 0 To Localdevice.DeviceDataSet.Tables("CalibrationLimits").Rows.Count - 1
                                Dim r As System.Data.DataRow = Localdevice.DeviceDataSet.Tables("CalibrationLimits").Rows(ind_riga)
                                If CStr(r("CalibrationTypeID")) = Localdevice.NomeDesAttivo Then
                                    Dim indice_offset_bytes As Int32 = CInt(r("OffsetByte"))
                                    Dim Tipo = Convert.ToInt32(r("Type"))

                                    Select Case Tipo
                                        Case 12
                                            ' Word order comes from the MC_LSBMSB flag of the
                                            ' first Microchip row.
                                            Dim valore_alto As Double = MathModule.ValoreIndianoWord(sbuf, indice_offset_bytes, CBool(Localdevice.DeviceDataSet.Tables("Microchip").Rows(0)("MC_LSBMSB")))
                                            indice_offset_bytes += 2

                                            Dim valore_basso As Double = MathModule.ValoreIndianoWord(sbuf, indice_offset_bytes, CBool(Localdevice.DeviceDataSet.Tables("Microchip").Rows(0)("MC_LSBMSB")))
                                            Dim esponente, divisore, limite_min As Double

                                            esponente = CDbl(r("ZN1"))
                                            divisore = CDbl(r("ZN2"))
                                            If divisore = 0 Then divisore = 1

                                            ' A zero first word gives 0 for both limits. With words
                                            ' 1000 and 500, exponent 0 and divisor 1: min =
                                            ' 15000000 x 500 / 1000 = 7500000 and max = 7500000 +
                                            ' 3840000000 / 1000 = 11340000.
                                            If valore_alto = 0 Then
                                                limite_min = 0
                                            Else
                                                limite_min = 15000000.0 * valore_basso / (valore_alto * 2 ^ esponente * divisore)
                                            End If

                                            Dim limite_max As Double
                                            If valore_alto = 0 Then
                                                limite_max = 0
                                            Else
                                                limite_max = limite_min + 3840000000.0 / (valore_alto * 2 ^ esponente * divisore)
                                            End If

                                            ' Code 12 sets both values of the pair, so a code 22
                                            ' row shows its value in pass 0 only if the code 12
                                            ' row came earlier in the table.
                                            ValoriLimite(12) = limite_max
                                            ValoriLimite(22) = limite_min

                                            If passo = 1 Then
                                                CorreggiScale(12, limite_min, limite_max, Localdevice.NomeDesAttivo)
                                                AggiungiLimiteAiValori(r)
                                            Else
                                                elenco_limiti = elenco_limiti + vbCrLf + CStr(r("FactoryName")) + " = " + Str(ValoriLimite(CInt(r("Type"))))
                                            End If

                                        Case 22
                                            If passo = 1 Then
                                                AggiungiLimiteAiValori(r)
                                            Else
                                                elenco_limiti = elenco_limiti + vbCrLf + CStr(r("FactoryName")) + " = " + Str(ValoriLimite(CInt(r("Type"))))
                                            End If

                                        Case 13
                                            Dim valore_alto, valore_basso, limite_max As Double

                                            ' One-byte limits read two bytes, two-byte limits two
                                            ' words; max = high × 256 + low and min = low, so
                                            ' bytes 2 and 10 give 522 and 10.
                                            If CInt(r("NByte")) = 1 Then
                                                valore_alto = sbuf(indice_offset_bytes)
                                                indice_offset_bytes += 1
                                                valore_basso = sbuf(indice_offset_bytes)
                                            Else
                                                valore_alto = MathModule.ValoreIndianoWord(sbuf, indice_offset_bytes, CBool(Localdevice.DeviceDataSet.Tables("Microchip").Rows(0)("MC_LSBMSB")))
                                                indice_offset_bytes += 2
                                                valore_basso = MathModule.ValoreIndianoWord(sbuf, indice_offset_bytes, CBool(Localdevice.DeviceDataSet.Tables("Microchip").Rows(0)("MC_LSBMSB")))
                                            End If

                                            Dim limite_min As Double
                                            limite_max = valore_alto * 256 + valore_basso
                                            limite_min = valore_basso

                                            ValoriLimite(13) = limite_max
                                            ValoriLimite(23) = limite_min

                                            If passo = 1 Then
                                                CorreggiScale(13, limite_min, limite_max, Localdevice.NomeDesAttivo)
                                                AggiungiLimiteAiValori(r)
                                            Else
                                                elenco_limiti = elenco_limiti + vbCrLf + CStr(r("FactoryName")) + " = " + Str(ValoriLimite(CInt(r("Type"))))
                                            End If

                                        Case 23
                                            If passo = 1 Then
                                                AggiungiLimiteAiValori(r)
                                            Else
                                                elenco_limiti = elenco_limiti + vbCrLf + CStr(r("FactoryName")) + " = " + Str(ValoriLimite(CInt(r("Type"))))
                                            End If

                                        Case 14, 15, 16, 17, 18, 19, 20
                                            ' XD1 sets the sign of the low word: 0 forces
                                            ' negative, 1 positive, 2 converts it as two's
                                            ' complement.
                                            Dim modo_segno As Int32 = CInt(r("XD1"))
                                            Dim limite_min, limite_max As Double
                                            Dim decimali As Double = CDbl(r("XD2"))

                                            Dim valore_alto As Double = MathModule.ValoreIndianoWord(sbuf, indice_offset_bytes, CBool(Localdevice.DeviceDataSet.Tables("Microchip").Rows(0)("MC_LSBMSB")))
                                            indice_offset_bytes += 2

                                            Dim valorebasso As Double = MathModule.ValoreIndianoWord(sbuf, indice_offset_bytes, CBool(Localdevice.DeviceDataSet.Tables("Microchip").Rows(0)("MC_LSBMSB")))

                                            If modo_segno = 0 Then
                                                valorebasso = -Math.Abs(valorebasso)
                                            End If

                                            If modo_segno = 1 Then
                                                valorebasso = Math.Abs(valorebasso)
                                            End If

                                            If modo_segno = 2 Then
                                                MathModule.CONV_COMP2_Limite_con_segno(valorebasso, 65535UL)
                                            End If

                                            ' XD2 is the number of decimals: high 500, low 100 and
                                            ' 1 decimal give max 60 and min 10; max goes to the
                                            ' type code and min to code + 10.
                                            limite_max = (valore_alto + valorebasso) / (10 ^ decimali)

                                            limite_min = valorebasso / (10 ^ decimali)

                                            ValoriLimite(CInt(r("Type"))) = limite_max
                                            ValoriLimite(CInt(r("Type")) + 10) = limite_min

                                            If passo = 1 Then
                                                CorreggiScale(CInt(r("Type")), limite_min, limite_max, Localdevice.NomeDesAttivo)
                                                AggiungiLimiteAiValori(r)
                                            Else
                                                elenco_limiti = elenco_limiti + vbCrLf + CStr(r("FactoryName")) + " = " + Str(ValoriLimite(CInt(r("Type"))))
                                            End If

                                        Case 24, 25, 26, 27, 28, 29, 30
                                            If passo = 1 Then
                                                AggiungiLimiteAiValori(r)
                                            Else
                                                elenco_limiti = elenco_limiti + vbCrLf + CStr(r("FactoryName")) + " = " + Str(ValoriLimite(CInt(r("Type"))))
                                            End If
                                    End Select

                                End If
                            Next
                            If passo = 0 Then
                                Dim messaggio() As String = {elenco_limiti}
                                Dim risp As MsgBoxResult = CymeTix.Filtered_Gestione_MsgBox(Sharedvars.CurrentForm, Sharedvars.extern_DialogIsActive, Sharedvars.ApplicationMenu, Sharedvars.CommonMenu, Sharedvars.Extern_LinguaSel, MsgBoxStyle.YesNo, 30, messaggio)
                                ' No keeps every limit row and scaling as it was.
                                If risp = MsgBoxResult.No Then
                                    Exit Sub
                                End If

                            End If
                        Next passo

                        ' Deletes only the active descriptor's limit rows; AcceptChanges commits
                        ' these deletions and all other pending changes of the DataSet.
                        Dim rows As System.Data.DataRow() = Localdevice.DeviceDataSet.Tables("CalibrationLimits").Select("CalibrationTypeID = '" + QuotaFiltro(Localdevice.NomeDesAttivo) + "'")
                        For Each r As System.Data.DataRow In rows
                            r.Delete()
                        Next
                        Localdevice.DeviceDataSet.AcceptChanges()

                    Else
                        GoTo GETFILEAGAIN
                    End If
                Else
                    GoTo GETFILEAGAIN
                End If
            End If


        End Sub

        ''' <summary>
        ''' raddoppia gli apici di un valore da inserire in un filtro di DataTable.Select
        ''' </summary>
        Private Shared Function QuotaFiltro(ByVal valore As String) As String
            ' Doubling apostrophes keeps a value inside the quotes of a DataTable.Select filter:
            ' A'B becomes A''B.
            Return Replace(valore, "'", "''")
        End Function


#Region "IDisposable"
        ''' <summary>
        ''' Holds no resources, so there is nothing to release.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose

        End Sub

#End Region

    End Class

End Namespace
