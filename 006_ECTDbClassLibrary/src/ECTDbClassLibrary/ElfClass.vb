' Reads the variable symbols of an ELF file, an ar library of object files or an EST array file,
' and turns them into lookup structures. A load call picks a reader from the file header.
' ELF/DWARF files and libraries are analysed in this process or by an external reader program
' through a memory-mapped file. EST files, and ELF files the local reader could not open, go to
' the remote agent interface. Every path fills TMPListaVariabiliElfOriginale, from which the load
' builds the public flat list, VariableMap, a compact list folding array elements, and a tree of
' name segments. Naviga2 walks that tree, so it needs a completed load.
Imports System.IO
Imports System.IO.MemoryMappedFiles
Imports System.Text
Imports LandaVik
Imports LandaVik.StringModule
Imports GallaNor.CommonModuleAC
Imports TorriRix.ECTSharedEnumAndTypes
Imports TALDARIO
Imports TALDARIO.ELF.Dwarf_analyzer

Namespace ECTDbClassLibrary
''' <summary>
''' Instances keep state between calls: a load method must succeed before Naviga2 or the public
''' lists give meaningful results, and each later load replaces the lists, the map and the tree.
''' </summary>
Public Class ElfClass
    Implements IDisposable

    ''' <summary>
    ''' The ELFVarType codes of a symbol (as the ELF analysis sets them: 0 number, 1 unsigned, 2
    ''' signed, 3 float), with the bit and text kinds of the symbol lists.
    ''' </summary>
    Public Enum ELFVarTypeEnum As Byte
        NumberType = 0
        ELF_TYPE_CHAR = 1
        ELF_TYPE_BYTE = 2
        ''' <summary>
        ''' Code 3 is the one Naviga2 refuses when NoFloat is set, and the remote path drops entries
        ''' with this code that are 8 bytes wide.
        ''' </summary>
        FloatType = 3
        BistableType = 4
        StringType = 5
    End Enum

    ''' <summary>
    ''' Result of Naviga2. Originale is the matched flat-list entry and NewName its name in the ][
    ''' form. NewNameAddress is its address. LastName is the path rebuilt from the tree with each
    ''' array segment at its last index. ArrayElementsCount is the product of LastName's trailing
    ''' dimensions. LastNameAddress is derived from these values.
    ''' </summary>
    Structure ELFChildType
        Dim Originale As ElfObjectType_ECT
        Dim NewName As String
        Dim NewNameAddress As UInt32
        Dim LastName As String
        Dim LastNameAddress As UInt32
        Dim ArrayElementsCount As Integer

    End Structure
    ''' <summary>
    ''' One entry of the compact list: oggettobase is a plain variable or the element of an array
    ''' whose indexes are all zero, ArrayElementsCount starts at 1 for such an element and grows by
    ''' one for each later element folded onto it, and LastName holds the name of the last folded
    ''' element.
    ''' </summary>
    <Serializable()>
    Structure ElfCompactObjectType_ECT
        Dim oggettobase As ElfObjectType_ECT
        Dim LastName As String
        Dim ArrayElementsCount As Integer
    End Structure

    ''' <summary>
    ''' Data of one navigation-tree node: NomeVariabile is one name segment without brackets, index
    ''' the flat-list position of its first entry under element 0, minOccurs and maxOccurs the
    ''' element count (last index + 1), offset the stride in list entries between consecutive
    ''' elements, and arrayFlag whether the segment had brackets. The root uses index -1.
    ''' </summary>
    Structure OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray
        Dim NomeVariabile As String 'SOLO NOME!!!
        Dim arrayFlag As Boolean
        Dim index As Integer
        Dim minOccurs As Integer
        Dim maxOccurs As Integer
        Dim offset As Integer
    End Structure
    'QUESTA CLASSE CONTIENE LE FUNZIONALITA RELATIVE ALLO STRUMENTO ELF-ECT UTILIZZATO PER DIVERSE FUNZIONI


    'This variable contains all symbols names associated with their
    'index inside "ListaVariabiliElfOriginale".
    'This variable is used only as a support in order to find a symbol name
    '(when analyzing an element, so during a test) as quickly as possible.
    Public VariableMap As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Set to True when a load completes and never set back to False here, so after a failed reload
    ''' it still reports the earlier load.
    ''' </summary>
    Public ElfIsLoaded As Boolean = False
    Protected disposed As Boolean = False

    ''' <summary>
    ''' Working list filled by the analysis paths; Naviga2 and the tree index into it, and
    ''' CostruisciAlberoNavigazione rewrites its names to the ].SL[ form after the load has copied
    ''' it into ListaVariabiliElfOriginale.
    ''' </summary>
    Private TMPListaVariabiliElfOriginale() As ElfObjectType_ECT = {}

    ''' <summary>
    ''' Public flat list sized to the symbol count on each successful load; a failed load leaves it
    ''' with one default entry.
    ''' </summary>
    Public ListaVariabiliElfOriginale() As ElfObjectType_ECT = {}
    ''' <summary>
    ''' Trimmed after folding to the number of entries actually filled, so it is usually shorter
    ''' than the flat list.
    ''' </summary>
    Public ListaVariabiliElfOriginaleCompatta() As ElfCompactObjectType_ECT = {}

    ''' <summary>
    ''' Parallel to ListaVariabiliElfOriginale: True for entries that opened a compact entry (plain
    ''' names and all-zero array elements), False for later array elements, repeated names and
    ''' unnamed entries.
    ''' </summary>
    Public ListaVariabiliElfOriginaleFirstArray() As Boolean

    ''' <summary>
    ''' Root of the tree of name segments; AggiungiNodiAlbero fills it and Naviga2 reads it, and
    ''' every load replaces it.
    ''' </summary>
    Private OggettoNavigazione As GenericObjectTree

    Private ReadOnly SeparatoreStriga As Char

    ''' <summary>
    ''' MyElfoLetto and the three fields below cache the last looked-up variable;
    ''' LoadElfForValidation returns them without reloading when the same name is asked again and a
    ''' value was found.
    ''' </summary>
    Public MyElfoLetto As Boolean = False
    Public MyNomeVarDaIndividuare As String = ""
    Public MyVarDaIndividuare As String = ""
    Public MyAddressOfVarDaIndividuare As Long = 0

    'flag x sapere se usare l'analisi tramite agente (estarray true) oppure lo standard dwarf (false)
    Private Final As Boolean = False

    ''' <summary>
    ''' Runs RalvaNo.exe and decodes its two results in order: the XML with the found address
    ''' and value, then the serialized variables. Any decoding failure becomes
    ''' RESULT_FILE_UNREADABLE_ERROR, and helper errors are returned as they came.
    ''' </summary>
    Private Function AnalizzaElfInProcessoEsterno(ByVal NomeFileCompleto As String, ByVal ShowProgress As Boolean, ByVal ExcludedPrefixesList As List(Of String), ByVal useIncludedAddressRangesList As Boolean, ByVal IncludedAddressRangesList As List(Of AddressRange), ByVal NomeVarDaIndividuare As String, ByRef AddressOfVarDaIndividuare As Long, ByRef OutputVarname As String, ByRef dataArray As ElfObjectType_ECT(), ByRef ErrorMessage As String) As ELF.Consts.DWARF_ANALYSIS_RESULTCODE

        Dim analyzeErrorCode As ELF.Consts.DWARF_ANALYSIS_RESULTCODE = ELF.Consts.DWARF_ANALYSIS_RESULTCODE.UNHANDLED_ERROR
        Dim ResultData As Byte() = New Byte() {}
        Dim ConfigData As Byte() = New Byte() {}

        ' Fills the result code and the two byte blocks read back from shared memory; the blocks
        ' are decoded only when the run itself reports SUCCESS.
        EseguiLettoreElfEsterno(NomeFileCompleto, ShowProgress, ExcludedPrefixesList, useIncludedAddressRangesList, IncludedAddressRangesList, NomeVarDaIndividuare, analyzeErrorCode, ResultData, ConfigData)

        If analyzeErrorCode = ELF.Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS Then
            If LeggiRisultatoAnalisi(AddressOfVarDaIndividuare, OutputVarname, ErrorMessage, ResultData) Then
                ' The variable list is decoded only after the XML result has been read, so an
                ' unreadable XML result skips deserialization, and both failures give the same
                ' code.
                If Not DeserializzaVariabili(ConfigData, dataArray) Then
                    analyzeErrorCode = ELF.Consts.DWARF_ANALYSIS_RESULTCODE.RESULT_FILE_UNREADABLE_ERROR
                End If
            Else
                analyzeErrorCode = ELF.Consts.DWARF_ANALYSIS_RESULTCODE.RESULT_FILE_UNREADABLE_ERROR
            End If
        End If

        Return analyzeErrorCode

    End Function

    ''' <summary>
    ''' Turns any exception from DeserializzaDati into False; dataArray is replaced only when the
    ''' stream has been deserialized completely.
    ''' </summary>
    Private Function DeserializzaVariabili(ByVal ConfigData As Byte(), ByRef dataArray() As ElfObjectType_ECT) As Boolean

        Dim risultato As Boolean

        Try
            risultato = DeserializzaDati(ConfigData, dataArray)
        Catch ex As Exception
            risultato = False
        End Try

        Return risultato

    End Function

    ''' <summary>
    ''' Reads the XML that the external run leaves in the result area: the bytes are decoded as
    ''' UTF-8 (code page 65001, as when the request was written), loaded into a DataSet, and the
    ''' first MainData row supplies the address and value. idErrorDetail is optional and becomes
    ''' empty when its column is absent. Empty data, a missing table or row, or DBNull in a required
    ''' column throws inside the Try and gives False; outputs assigned before the failing step keep
    ''' their new values.
    ''' </summary>
    Private Function LeggiRisultatoAnalisi(ByRef AddressOfVarDaIndividuare As Long, ByRef OutputVarname As String, ByRef ErrorMessage As String, ByVal ResultData As Byte()) As Boolean

        Dim risultato As Boolean = False
        Dim MioDataSet As New DataSet

        Try
            Dim testoXml As String = Encoding.GetEncoding(65001).GetString(ResultData, 0, ResultData.Length)
            Dim MioDataRow As DataRow

            Using lettore As New StringReader(testoXml)
                MioDataSet.ReadXml(lettore)
            End Using

            ' Rows(0) throws when the table has no rows, which ends in the Catch below.
            MioDataRow = MioDataSet.Tables("MainData").Rows(0)

            AddressOfVarDaIndividuare = CLng(MioDataRow.Item("idSymbolAddress"))
            OutputVarname = CStr(MioDataRow.Item("idSymbolValue"))

            If MioDataRow.Table.Columns.Contains("idErrorDetail") Then
                ErrorMessage = CStr(MioDataRow.Item("idErrorDetail"))
            Else
                ErrorMessage = ""
            End If

            risultato = True

        Catch ex As Exception
            risultato = False
        Finally
            MioDataSet.Dispose()
        End Try

        Return risultato

    End Function

    ''' <summary>
    ''' Loads the symbols for validation when the feature is enabled. It resets the lists, map and
    ''' tree, fills TMPListaVariabiliElfOriginale through CaricaVariabiliElf, then rebuilds the
    ''' public list, VariableMap, the compact list and the navigation tree, returning True only when
    ''' all of that completes.
    ''' </summary>
    Public Function LoadElfForValidation(ByVal Remotable32AgentInterfaceObject As Remotable32AgentInterface.IRemotable32AgentInterface, ByVal AutomaticValidationIsEnabledFlag As Boolean, ByVal NomeFileCompleto As String, ByVal ExcludedPrefixesList As List(Of String), ByVal useIncludedAddressRangesList As Boolean, ByVal IncludedAddressRangesList As List(Of AddressRange), ByVal ArrayGroupingFlag As Boolean, ByVal NomeVarDaIndividuare As String, ByVal SizeVarDaIndividuare As Integer, ByRef VarDaIndividuare As String, ByRef AddressOfVarDaIndividuare As Long) As Boolean

        If Not AutomaticValidationIsEnabledFlag Then
            Return False
        End If

        ' Shortcut for a repeated lookup: after a load, the same variable name with a non-empty
        ' cached value returns the cache and keeps the lists and tree of the earlier load. Only
        ' the variable name is compared, not NomeFileCompleto.
        If MyElfoLetto And MyVarDaIndividuare <> "" And MyNomeVarDaIndividuare = NomeVarDaIndividuare Then
            VarDaIndividuare = MyVarDaIndividuare
            AddressOfVarDaIndividuare = MyAddressOfVarDaIndividuare

            Return True
        End If

        'inizializzo il max array
        ReDim ListaVariabiliElfOriginale(0)
        ' Each list shrinks to one default entry first, so a failed load leaves one-element lists
        ' rather than the previous symbols.
        ReDim ListaVariabiliElfOriginaleFirstArray(0)
        ReDim ListaVariabiliElfOriginaleCompatta(0)

        'OR.10.479-------------------------------------------------------------------------------------------------------

        'OR.12.835 uso stringhe normali anziche ECT
        InizializzaAlberoNavigazione()

        ' Cleared before loading, so a failed load leaves the map empty.
        VariableMap.Clear()

        ' CaricaVariabiliElf shows its own messages and returns False; whatever
        ' TMPListaVariabiliElfOriginale then holds is not copied into the public lists.
        If Not CaricaVariabiliElf(Remotable32AgentInterfaceObject, NomeFileCompleto, ExcludedPrefixesList, useIncludedAddressRangesList, IncludedAddressRangesList, ArrayGroupingFlag, NomeVarDaIndividuare, SizeVarDaIndividuare, VarDaIndividuare, AddressOfVarDaIndividuare) Then
            Dim VARIABILIPERERRORE As Integer
            VARIABILIPERERRORE = TMPListaVariabiliElfOriginale.Length
            Return False
        End If

        ' All three lists get the symbol count; the compact list is trimmed after the loop. A
        ' count of 0 gives ReDim(-1), an empty array.
        ReDim ListaVariabiliElfOriginale(TMPListaVariabiliElfOriginale.Length - 1)
        ReDim ListaVariabiliElfOriginaleFirstArray(TMPListaVariabiliElfOriginale.Length - 1)
        ReDim ListaVariabiliElfOriginaleCompatta(TMPListaVariabiliElfOriginale.Length - 1)

        Array.Copy(TMPListaVariabiliElfOriginale, ListaVariabiliElfOriginale, TMPListaVariabiliElfOriginale.Length)


        Dim NumeroListaVariabiliElfOriginaleCompatta As Integer = -1

        ' Folds array elements: an array element whose indexes are all zero opens a compact entry,
        ' and each later element with a non-zero index adds one to the most recent entry. Example:
        ' arr[0], arr[1], arr[2] give one entry with oggettobase arr[0], ArrayElementsCount 3 and
        ' LastName arr[2]. This relies on each array's elements following its zero element in the
        ' list.
        For CountIndici = 0 To ListaVariabiliElfOriginale.Length - 1

            ListaVariabiliElfOriginaleFirstArray(CountIndici) = False

            ' An unnamed entry gets no map key, no compact entry and a False flag.
            If ListaVariabiliElfOriginale(CountIndici).DaDll.Name IsNot Nothing Then

                ' A repeated name keeps the index of its first occurrence in VariableMap and is
                ' left out of the compact list.
                If Not VariableMap.ContainsKey(ListaVariabiliElfOriginale(CountIndici).DaDll.Name) Then

                    VariableMap.Add(ListaVariabiliElfOriginale(CountIndici).DaDll.Name, CountIndici)

                    'OR.12.85b
                    Dim NomeVar = ListaVariabiliElfOriginale(CountIndici).DaDll.Name.Replace("][", "")

                    ' Removing ][ merges the dimensions of a multi-dimensional name into one
                    ' group, so m[0][0] becomes m[00] and m[1][0] becomes m[10].
                    Dim indexInizioArray = NomeVar.IndexOf("[")

                    If indexInizioArray > -1 Then 'se è array

                        Dim isFirstArray = True

                        Do
                            ' Groups are checked left to right: an all-zero group keeps the search
                            ' going, and the first non-zero group marks a later element and stops
                            ' it.
                            Dim indexFineArray = NomeVar.IndexOf("]", indexInizioArray)

                            If indexFineArray > -1 Then
                                Dim stringaPartSimbolNum = NomeVar.Substring(indexInizioArray + 1, indexFineArray - indexInizioArray - 1)
                                ' Compared with a run of zeros of the same length, so [00] counts
                                ' as zero, and so does an empty pair [].
                                Dim stringaPartSimbolNumZeri As New String("0"c, indexFineArray - indexInizioArray - 1)
                                If stringaPartSimbolNum = stringaPartSimbolNumZeri Then
                                    'continua ad esaminare se # di [0]
                                Else
                                    'non è primo array
                                    isFirstArray = False
                                    ' Adds to the latest compact entry; a non-zero element met
                                    ' while the counter is still -1 would index outside the array,
                                    ' so the list must not start with one.
                                    ListaVariabiliElfOriginaleCompatta(NumeroListaVariabiliElfOriginaleCompatta).ArrayElementsCount += 1
                                    ListaVariabiliElfOriginaleCompatta(NumeroListaVariabiliElfOriginaleCompatta).LastName = ListaVariabiliElfOriginale(CountIndici).DaDll.Name
                                    Exit Do
                                End If
                            Else
                                ' A [ with no ] after it gives neither a compact entry nor a
                                ' count.
                                isFirstArray = False
                                Exit Do
                            End If

                            indexInizioArray = NomeVar.IndexOf("[", indexFineArray)

                        Loop While indexInizioArray > -1

                        ' Only a name whose groups are all zero opens an entry, starting its count
                        ' at 1.
                        If isFirstArray Then
                            NumeroListaVariabiliElfOriginaleCompatta += 1

                            ListaVariabiliElfOriginaleCompatta(NumeroListaVariabiliElfOriginaleCompatta).oggettobase = ListaVariabiliElfOriginale(CountIndici)
                            ListaVariabiliElfOriginaleCompatta(NumeroListaVariabiliElfOriginaleCompatta).ArrayElementsCount = 1
                            ListaVariabiliElfOriginaleFirstArray(CountIndici) = True
                        End If

                    Else


                        ' A name without brackets opens its own compact entry, with
                        ' ArrayElementsCount left at 0.
                        NumeroListaVariabiliElfOriginaleCompatta += 1
                        ListaVariabiliElfOriginaleCompatta(NumeroListaVariabiliElfOriginaleCompatta).oggettobase = ListaVariabiliElfOriginale(CountIndici)
                        ListaVariabiliElfOriginaleFirstArray(CountIndici) = True
                    End If


                End If

            End If

        Next


        ' Trims to the entries filled; with none the counter is -1 and the array becomes empty.
        ReDim Preserve ListaVariabiliElfOriginaleCompatta(NumeroListaVariabiliElfOriginaleCompatta)

        ' CostruisciAlberoNavigazione has no False return, so the load completes here unless it
        ' throws.
        If CostruisciAlberoNavigazione() Then   '8899
            ElfIsLoaded = True
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Replaces the tree with a fresh root named MemoryMap whose data has index -1 and a single
    ''' occurrence; Naviga2 starts every search by matching this root's name.
    ''' </summary>
    Private Sub InizializzaAlberoNavigazione()
        Dim elfChildrenOrigin As New OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray
        elfChildrenOrigin.NomeVariabile = "MemoryMap"
        elfChildrenOrigin.arrayFlag = False
        elfChildrenOrigin.index = -1
        elfChildrenOrigin.minOccurs = 1
        elfChildrenOrigin.maxOccurs = 1
        elfChildrenOrigin.offset = 0
        OggettoNavigazione = New GenericObjectTree(elfChildrenOrigin, "MemoryMap")
    End Sub

    ''' <summary>
    ''' Rewrites every TMPListaVariabiliElfOriginale name so that each extra dimension becomes its
    ''' own dotted segment named SL, then rebuilds the tree from index 0 with an empty prefix.
    ''' Example: m[0][0], m[0][1], m[1][0], m[1][1] become m[0].SL[0] to m[1].SL[1], and the tree
    ''' gets node m (2 elements, stride 2) with child SL (2 elements, stride 1).
    ''' </summary>
    Private Function CostruisciAlberoNavigazione() As Boolean
        'OR.12.755 OR.12.756

        'nuovo metodo di caricamento.
        Dim CountIndici As Integer

        Dim Ultimo As Integer = UBound(TMPListaVariabiliElfOriginale)

        For CountIndici = 0 To Ultimo
            Dim StringBase As String = TMPListaVariabiliElfOriginale(CountIndici).DaDll.Name
            SostituisciStringa(StringBase, "][", "].SL[")
            TMPListaVariabiliElfOriginale(CountIndici).DaDll.Name = StringBase
        Next

        ' Reset again right before filling, so the fill starts from an empty root.
        InizializzaAlberoNavigazione()

        CountIndici = 0

        ' CountIndici is passed by reference and the recursive fill moves it across the whole
        ' list.
        AggiungiNodiAlbero("", CountIndici, OggettoNavigazione("MemoryMap"))
        Return True


    End Function

    ''' <summary>
    ''' Writes a text listing of the tree into ListaGruppiLogici by depth-first recursion over
    ''' TMPListaVariabiliElfOriginale, so it needs a completed load. A named node writes its dotted
    ''' path, its children are then visited with the path extended by the name and a dot, and a
    ''' closing append adds the node's start address and StartStop in hexadecimal. StartStop is
    ''' passed by reference, so the stop written after a subtree is the last value set inside it.
    ''' </summary>
    Private Sub CreaListaGruppiLogici(NodoCorrente As GenericObjectTree, ByRef PrefissoCorrente As String, ByRef StartStop As UInt32, ByRef ListaGruppiLogici As Text.StringBuilder)

        Dim NuovoPrefisso As String = ""
        Dim indexInizioPrefisso As String = ""

        Dim datoMemoriaTMP As OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray


        ' The root (no data, or the name MemoryMap) adds no text and no prefix, but its closing
        ' append below still runs once the builder holds text.
        If NodoCorrente.Data IsNot Nothing Then

            datoMemoriaTMP = DirectCast(NodoCorrente.Data, OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray)

            If Not datoMemoriaTMP.NomeVariabile = "MemoryMap" Then


                If Not datoMemoriaTMP.NomeVariabile.Trim = "" Then

                    ListaGruppiLogici.Append(PrefissoCorrente & datoMemoriaTMP.NomeVariabile)
                    ' Start and stop come from the node's first entry: start is Address in
                    ' hexadecimal and stop is Address + byteSize - 1, so 0x2000 with 4 bytes gives
                    ' 0x2003.
                    indexInizioPrefisso = TMPListaVariabiliElfOriginale(datoMemoriaTMP.index).DaDll.Address.ToString("X")
                    NuovoPrefisso = datoMemoriaTMP.NomeVariabile & "."
                    StartStop = TMPListaVariabiliElfOriginale(datoMemoriaTMP.index).DaDll.Address + TMPListaVariabiliElfOriginale(datoMemoriaTMP.index).DaDll.byteSize - 1

                End If


            End If

        End If

        ' The prefix grows by name and dot for the children; with prefix a. and node b they see
        ' a.b. and the block at the end cuts it back to a..
        PrefissoCorrente = PrefissoCorrente & NuovoPrefisso


        For Each k In NodoCorrente.Keys

            CreaListaGruppiLogici(NodoCorrente(k), PrefissoCorrente, StartStop, ListaGruppiLogici)


        Next

        ' The address pair is appended only when the builder already holds text, so the root adds
        ' nothing while the listing is still empty.
        If ListaGruppiLogici.ToString <> "" Then

            ListaGruppiLogici.Append(" " & indexInizioPrefisso & " " & StartStop.ToString("X") & Environment.NewLine)

        End If

        ' Removes exactly the part added above; when it was the whole prefix the prefix becomes
        ' empty instead of calling Substring with length 0.
        If NuovoPrefisso.Length > 0 Then
            If PrefissoCorrente.Length = NuovoPrefisso.Length Then
                PrefissoCorrente = ""
            Else
                PrefissoCorrente = PrefissoCorrente.Substring(0, PrefissoCorrente.Length - NuovoPrefisso.Length)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resolves a dotted, indexed path to a flat-list index, returned through IndiceBase (-1 when
    ''' nothing valid matches), and fills StringaElemento and FiglioTrovato. It walks the tree one
    ''' segment at a time, keeping the deepest matched node's index and adding stride times index
    ''' for each bracketed segment. Example with s[0].x at 10, s[0].y at 11, s[1].x at 12, s[1].y at
    ''' 13: s[1].y matches s (stride 2, adds 2), then y (index 11), giving 13.
    ''' </summary>
    Public Sub Naviga2(CercaMi As String, NoFloat As Boolean, SingleVarSizeLimit As Integer, ByRef IndiceBase As Integer, ByRef StringaElemento As String, ByRef FiglioTrovato As ELFChildType)

        Dim StessoTipoParentesi As Boolean
        Dim PosizionePrimaParentesi As Integer
        Dim PosizioneSecondaParentesi As Integer
        Dim NomeElemento As String = ""

        StringaElemento = ""

        ' The query gets the same ].SL[ form as the tree names, so m[1][1] is split into the
        ' segments m[1] and SL[1].
        SostituisciStringa(CercaMi, "][", "].SL[")

        ' Prefixing MemoryMap makes the first segment match the root node.
        Dim StringaPart() As String = Split("MemoryMap" & "." & CercaMi, ".")
        Dim CountMax As Integer = 1
        Dim NomeCorrente As String
        Dim NomeSuccessivo As String

        Dim IndiceParentesi As Integer
        Dim NoStartArea As Boolean
        Dim OffsetAccumulato As Integer = 0

        Dim NomeSuccessivoCleanName As String

        Dim Grandezzaarray As UInt32 = 0
        Dim arrayFlag As Boolean = False

        ' Preset so that every early exit reports no match.
        IndiceBase = -1

        ' Before a load the tree may be missing or empty; the method then returns with IndiceBase
        ' -1 and an empty StringaElemento.
        If OggettoNavigazione Is Nothing Then
            Exit Sub
        End If

        If OggettoNavigazione.Count <= 0 Then
            Exit Sub
        End If


        NomeCorrente = StringaPart(0)
        NomeSuccessivo = StringaPart(1)

        Dim CalcolataParentesi As Boolean = False
        ' Splits the segment into name and index; a segment without brackets gets index 0 and
        ' CalcolataParentesi False, which is later compared with the node's arrayFlag.
        NomeSuccessivoCleanName = EstrapolaStringaFraDelimitatoriSemplificato(NomeSuccessivo, "[", "]", PosizionePrimaParentesi, PosizioneSecondaParentesi)
        If PosizionePrimaParentesi > -1 Then
            IndiceParentesi = CInt(Val(NomeSuccessivoCleanName))
            NomeSuccessivoCleanName = NomeSuccessivo.Remove(PosizionePrimaParentesi - 1)
            CalcolataParentesi = True
        Else
            IndiceParentesi = 0
            NomeSuccessivoCleanName = NomeSuccessivo
            CalcolataParentesi = False
        End If

        Dim CurrentGenericObjectTree As GenericObjectTree = OggettoNavigazione("MemoryMap")

        Dim NomeVariabileDaCercare As String = ""

        If CurrentGenericObjectTree Is Nothing Then Exit Sub

        ' Each pass matches the current node by NomeCorrente, looks up the next segment by its
        ' full key from the root, and either descends one level or stops.
        Do

            Dim oggettoCurrent As OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray
            Dim datoCurrent As Object = CurrentGenericObjectTree.Data

            If datoCurrent Is Nothing Then
                Dim tipo As OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray
                oggettoCurrent = tipo
            Else
                oggettoCurrent = DirectCast(datoCurrent, OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray)
            End If

            'cerco il nome con indice base
            'la prima volta sarà sempre il nodo radice, nome cercato = memorymap


            If StrComp(oggettoCurrent.NomeVariabile, NomeCorrente) = 0 Then

                ' Overwritten at each level, so only the deepest matched node's index remains, to
                ' which the gathered offsets are added after the loop.
                IndiceBase = oggettoCurrent.index
                NoStartArea = False

                If NomeVariabileDaCercare <> "" Then
                    NomeVariabileDaCercare = NomeVariabileDaCercare & "." & NomeSuccessivoCleanName
                Else
                    NomeVariabileDaCercare = NomeSuccessivoCleanName
                End If


                Dim oggettoCompTrovato As OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray

                ' The lookup key is the whole path built so far, such as s[0].y, because
                ' AggiungiNodiAlbero keyed nodes by their full prefix.
                Dim trovatocurrentGenericObjectTree As GenericObjectTree = CurrentGenericObjectTree.FindNodeByUniqueIdentifier(NomeVariabileDaCercare)

                If trovatocurrentGenericObjectTree Is Nothing Then
                    GoTo NoChildAnymore
                End If

                Dim datoTrovato As Object = trovatocurrentGenericObjectTree.Data

                If datoTrovato Is Nothing Then
                    Dim tipo As OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray
                    oggettoCompTrovato = tipo
                Else
                    oggettoCompTrovato = DirectCast(datoTrovato, OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray)
                End If

                If StrComp(oggettoCompTrovato.NomeVariabile, NomeSuccessivoCleanName) = 0 Then
                    Grandezzaarray = CUInt(oggettoCompTrovato.maxOccurs) 'qui ho il n. massimo di elementi
                    arrayFlag = oggettoCompTrovato.arrayFlag

                    ' An index not below the element count leaves NoStartArea False and the search
                    ' ends with -1. An index in range adds stride times index, so stride 2 and
                    ' index 1 add 2.
                    If IndiceParentesi < Grandezzaarray Then
                        IndiceBase = oggettoCompTrovato.index
                        Dim tmpOffset As Integer = oggettoCompTrovato.offset
                        OffsetAccumulato = OffsetAccumulato + tmpOffset * IndiceParentesi
                        NoStartArea = True
                    End If
                End If

                If Not NoStartArea Then
                    GoTo NoChildAnymore
                Else


                    ' NomeElemento is rebuilt from the tree with each array segment written at its
                    ' last index (element count - 1), not at the index asked for; it becomes
                    ' FiglioTrovato.LastName.
                    If NomeElemento.Length = 0 Then
                        NomeElemento = NomeSuccessivoCleanName
                    Else
                        NomeElemento = NomeElemento & "." & NomeSuccessivoCleanName
                    End If

                    If arrayFlag Then
                        NomeElemento = NomeElemento & "[" & Trim(Str(Grandezzaarray - 1)) & "]"
                    End If

                End If

                ' True when the index is negative or past the last element, or when brackets were
                ' given for a plain segment or left off an array segment (arr on an array, x[0] on
                ' a plain variable); it stops the walk and forces -1 at the exit.
                StessoTipoParentesi = (IndiceParentesi < 0 Or IndiceParentesi > Grandezzaarray - 1) Or ((CalcolataParentesi = arrayFlag) = False)

                ' Descends only while path segments remain and the current one was valid.
                If CountMax < UBound(StringaPart) And Not StessoTipoParentesi Then

                    'aggiorno la chiave che sta cercando per poter profondere nella prossima iterazione
                    'se array sono nella definizione di array che ha figli -> aggiungo [0]
                    If arrayFlag Then
                        ' Members of an array are keyed under element 0, so the next key is built
                        ' from name[0].
                        NomeVariabileDaCercare = NomeVariabileDaCercare & "[0]"
                    End If

                    NomeCorrente = NomeSuccessivoCleanName
                    CountMax += 1
                    NomeSuccessivo = StringaPart(CountMax)
                    NomeSuccessivoCleanName = EstrapolaStringaFraDelimitatoriSemplificato(NomeSuccessivo, "[", "]", PosizionePrimaParentesi, PosizioneSecondaParentesi)
                    If PosizionePrimaParentesi > -1 Then
                        IndiceParentesi = CInt(Val(NomeSuccessivoCleanName))
                        NomeSuccessivoCleanName = NomeSuccessivo.Remove(PosizionePrimaParentesi - 1)
                        CalcolataParentesi = True
                    Else
                        IndiceParentesi = 0
                        NomeSuccessivoCleanName = NomeSuccessivo
                        CalcolataParentesi = False
                    End If
                    CurrentGenericObjectTree = trovatocurrentGenericObjectTree
                Else
                    Exit Do
                End If

            End If

        Loop

        ' Adds the strides gathered on the way: 11 + 2 = 13 in the s[1].y example.
        IndiceBase = IndiceBase + OffsetAccumulato


        ' An offset that runs past the end of the list gives -1 instead of an out-of-range read.
        If IndiceBase > UBound(TMPListaVariabiliElfOriginale) Then
            IndiceBase = -1
            GoTo Esci_da_cerca2
        End If

        ' Float entries (type code 3) are refused only when NoFloat is set; entries wider than
        ' SingleVarSizeLimit bytes are refused in every case.
        If NoFloat Then
            If TMPListaVariabiliElfOriginale(IndiceBase).DaDll.flagELFVarType = 3 Then
                IndiceBase = -1
                GoTo Esci_da_cerca2
            End If
        End If

        If TMPListaVariabiliElfOriginale(IndiceBase).DaDll.byteSize > SingleVarSizeLimit Then
            IndiceBase = -1
            GoTo Esci_da_cerca2
        End If

        ' The returned names go back to the ][ form used outside the tree.
        StringaElemento = TMPListaVariabiliElfOriginale(IndiceBase).DaDll.Name
        SostituisciStringa(StringaElemento, "].SL[", "][")
        SostituisciStringa(NomeElemento, "].SL[", "][")
        '*************************************************************************

        FiglioTrovato.Originale = TMPListaVariabiliElfOriginale(IndiceBase)
        FiglioTrovato.NewName = StringaElemento
        FiglioTrovato.NewNameAddress = FiglioTrovato.Originale.DaDll.Address
        FiglioTrovato.LastName = NomeElemento
        ' Counts the elements named by LastName's trailing brackets.
        FiglioTrovato.ArrayElementsCount = ContaElementiArray(NomeElemento)

        ' For a non-array match LastNameAddress is the first address past the variable. Otherwise
        ' it is Address + (elements in LastName - elements in StringaElemento) * byteSize: for
        ' arr[1] of arr[0..2] with 4-byte elements this is Address + (3 - 2) * 4, the start of
        ' arr[2].
        If FiglioTrovato.ArrayElementsCount = 0 Then
            FiglioTrovato.LastNameAddress = FiglioTrovato.NewNameAddress + FiglioTrovato.Originale.DaDll.byteSize
        Else
            FiglioTrovato.LastNameAddress = FiglioTrovato.NewNameAddress + (FiglioTrovato.ArrayElementsCount - ContaElementiArray(StringaElemento)) * FiglioTrovato.Originale.DaDll.byteSize
        End If
        GoTo Esci_da_cerca2


NoChildAnymore:

        ' Reached when a segment is missing or its index is out of range.
        IndiceBase = -1

Esci_da_cerca2:
        SostituisciStringa(NomeElemento, "].SL[", "][")

        ' A bracket or range mismatch found in the walk overrides any index computed after it.
        If StessoTipoParentesi Then
            IndiceBase = -1
        End If

    End Sub


    'costruisce la struttura ad albero delle variabili
    ' il SL fra le parentesi quadre serve per gestire gli array multidimensionali

    Private Sub AggiungiNodiAlbero(idSource As String, ByRef CountIndici As Integer, ByRef IDaDisposalNodes As GenericObjectTree)
        Dim StringaPart As String = ""
        Dim IndicePart As Integer = 0
        Dim LenghtPart As Integer = 0

        Dim indexInizioArray As Integer
        Dim dimensioneArray As Integer
        Dim isArray As Boolean
        Dim indexInizioRadice As Integer

        Dim MaxDimensione As Integer

        ' The start is kept apart because CountIndici is both the loop variable and the caller's
        ' counter, shared by reference.
        Dim lastrootPos As Integer = CountIndici

        ' Consumes consecutive entries whose names start with idSource, adding one child per first
        ' segment, and stops at the first entry outside the prefix. Inner nodes recurse with the
        ' prefix extended by their element-0 segment, and arrays are then skipped to their last
        ' entry, so only element 0 of each array shapes the tree. The list must keep each prefix's
        ' entries together with element 0 first.
        For CountIndici = lastrootPos To UBound(TMPListaVariabiliElfOriginale)


            Dim StringaBase As String = TMPListaVariabiliElfOriginale(CountIndici).DaDll.Name



            indexInizioRadice = CountIndici 'valore iniziale poiché può essere figlio

            Dim CheckRoot As Boolean

            ' The first name outside the prefix ends this level; the caller continues from that
            ' entry.
            If Not StringaBase.StartsWith(idSource) Then

                Exit For

            End If
            Dim StringaTMP As String

            If Len(idSource) = 0 Then
                StringaTMP = StringaBase
            Else
                StringaTMP = StringaBase.Substring(idSource.Length, StringaBase.Length - idSource.Length)
            End If


            ' A dot in the remainder means the segment has members below it, so it becomes an
            ' inner node.
            CheckRoot = (StringaTMP.IndexOf(".") > -1)

            ' Wrapping the remainder in dots lets the helper take the text up to its first dot as
            ' the segment, e.g. s[0] from s[0].x.
            EstrapolaStringaFraDelimitatori(1, "." & StringaTMP & ".", ".", ".", StringaPart, IndicePart, LenghtPart, StringComparison.Ordinal)


            indexInizioArray = CountIndici 'valore iniziale poiché può essere senza array
            MaxDimensione = 0


            Dim StringaPartRadice As String = StringaPart


            ' Prefixing @ and cutting at [ gives the bare name; IndicePart above 0 marks a
            ' bracketed segment.
            EstrapolaStringaFraDelimitatori(1, "@" & StringaPart, "@", "[", StringaPart, IndicePart, LenghtPart, StringComparison.Ordinal)

            If IndicePart > 0 Then

                Dim StringaCorrente As String = ""
                isArray = True

                ' Scans the following entries that share name[: the stride MaxDimensione is the
                ' distance to the first one whose own index is above 0, and indexInizioArray ends
                ' on the last one. With s[0].x at 10, s[0].y at 11, s[1].x at 12 and s[1].y at 13,
                ' the stride is 12 - 10 = 2 and the scan ends at 13.
                For CountDimensione = CountIndici + 1 To UBound(TMPListaVariabiliElfOriginale)

                    If TMPListaVariabiliElfOriginale(CountDimensione).DaDll.Name.IndexOf(idSource & StringaPart & "[") = 0 Then

                        'si possono avere anche delle parentesi in array che si ripetono senza formare una matrice

                        If MaxDimensione = 0 Then
                            ' Only the first bracket after the prefix is read, so it is this
                            ' segment's own index.
                            Dim StringaFiglio As String = TMPListaVariabiliElfOriginale(CountDimensione).DaDll.Name.Substring(idSource.Length)
                            EstrapolaStringaFraDelimitatori(1, StringaFiglio, "[", "]", StringaCorrente, IndicePart, LenghtPart, StringComparison.Ordinal)
                            dimensioneArray = CInt(StringaCorrente) + 1
                            If dimensioneArray > 1 Then

                                MaxDimensione = CountDimensione - CountIndici
                            End If
                        End If
                        indexInizioArray = CountDimensione

                    Else
                        Exit For
                    End If

                Next
                ' The element count is the last entry's index + 1, 2 in the example above; an
                ' array with one element keeps stride 0.
                Dim StringaUltimo As String = TMPListaVariabiliElfOriginale(indexInizioArray).DaDll.Name.Substring(idSource.Length)
                EstrapolaStringaFraDelimitatori(1, StringaUltimo, "[", "]", StringaCorrente, IndicePart, LenghtPart, StringComparison.Ordinal)
                dimensioneArray = CInt(StringaCorrente) + 1


            Else
                ' A plain segment keeps its full text, one occurrence and stride 0.
                StringaPart = StringaPartRadice  'reset alla parte originale per infilarla senza parentesi
                isArray = False
                dimensioneArray = 1
            End If
            If CheckRoot Then

                ' Keys hold the whole prefix, such as s[0].y, which is the form Naviga2 looks up.
                Dim Key As String = idSource & StringaPart


                Dim DatoNodoLocaleGruppoLogico As New OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray
                DatoNodoLocaleGruppoLogico.NomeVariabile = StringaPart
                DatoNodoLocaleGruppoLogico.arrayFlag = isArray
                ' An inner node points at its first entry, so a path ending on s[1] resolves to
                ' the first entry of element 1.
                DatoNodoLocaleGruppoLogico.index = indexInizioRadice
                DatoNodoLocaleGruppoLogico.minOccurs = dimensioneArray
                DatoNodoLocaleGruppoLogico.maxOccurs = dimensioneArray
                DatoNodoLocaleGruppoLogico.offset = MaxDimensione

                ' A key seen before is reported through SuperDebugPrint, and the recursion below
                ' adds to the existing node.
                If Not IDaDisposalNodes.ContainsKey(Key) Then
                    IDaDisposalNodes.AddChild(DatoNodoLocaleGruppoLogico, Key)
                Else
                    SuperDebugPrint(Key)
                End If

                ' The prefix includes the element-0 segment (s[0]. in the example), and
                ' CountIndici comes back on the last member entry used.
                AggiungiNodiAlbero(idSource & StringaPartRadice & ".", CountIndici, IDaDisposalNodes(Key))

                ' Then jumps to the array's last entry so that the loop's Next skips elements 1
                ' onward.
                If CountIndici < indexInizioArray Then
                    CountIndici = indexInizioArray

                End If

            Else

                ' A leaf becomes a child keyed by its prefix and bare name; for an array its index
                ' is element 0's entry.
                Dim Key As String = idSource & StringaPart

                If isArray Then
                    Dim DatoNodoLocaleGruppoLogico As New OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray
                    DatoNodoLocaleGruppoLogico.NomeVariabile = StringaPart
                    DatoNodoLocaleGruppoLogico.arrayFlag = isArray
                    DatoNodoLocaleGruppoLogico.index = CountIndici
                    DatoNodoLocaleGruppoLogico.minOccurs = dimensioneArray
                    DatoNodoLocaleGruppoLogico.maxOccurs = dimensioneArray
                    DatoNodoLocaleGruppoLogico.offset = MaxDimensione

                    IDaDisposalNodes.AddChild(DatoNodoLocaleGruppoLogico, Key)
                Else
                    Dim DatoNodoLocaleGruppoLogico As New OggettoMemoria_PER_DatiDaOldDllCheNonHannoInfoSuArray
                    DatoNodoLocaleGruppoLogico.NomeVariabile = StringaPart
                    DatoNodoLocaleGruppoLogico.arrayFlag = isArray
                    DatoNodoLocaleGruppoLogico.index = CountIndici
                    DatoNodoLocaleGruppoLogico.minOccurs = dimensioneArray
                    DatoNodoLocaleGruppoLogico.maxOccurs = dimensioneArray
                    DatoNodoLocaleGruppoLogico.offset = MaxDimensione

                    IDaDisposalNodes.AddChild(DatoNodoLocaleGruppoLogico, Key)
                End If
                ' Skips the remaining elements of a leaf array; for a plain leaf this keeps
                ' CountIndici where it is.
                CountIndici = indexInizioArray
            End If

        Next

        ' Steps back one entry so that the caller's Next lands on the entry that ended this level,
        ' or past the list when the list ran out.
        CountIndici = CountIndici - 1

    End Sub


    ''' <summary>
    ''' Multiplies (index + 1) over the bracket groups at the end of the name, right to left.
    ''' m[2][3] gives 4 * 3 = 12, a[1].b[2] gives 3 because only trailing groups count, and an empty
    ''' name or one not ending in ] gives 1.
    ''' </summary>
    Private Function ContaElementiArray(NomeMatrice As String) As Integer

        Dim lunghezzastringa As Integer = Len(NomeMatrice)

        If lunghezzastringa = 0 Then Return 1

        If Right(NomeMatrice, 1) <> "]" Then
            Return 1
        End If

        ContaElementiArray = 1
        Dim posizione As Integer = NomeMatrice.Length
        Dim prossimachiusuraquadre As Integer = posizione


        Do
            ' Stops at the first character that is not ], the start of the part before the
            ' trailing groups.
            If (Mid(NomeMatrice, prossimachiusuraquadre, 1) <> "]") Then
                Exit Do
            End If

            Dim chiusuraquadre As Integer = prossimachiusuraquadre
            prossimachiusuraquadre -= 1

            Dim aperturaquadre As Integer = InStrRev(NomeMatrice, "[", prossimachiusuraquadre)

            ' An empty pair [] or a ] with no [ before it resets the product to 1.
            If aperturaquadre > 0 And chiusuraquadre - aperturaquadre > 1 Then
                ContaElementiArray = ContaElementiArray * (CInt(Val(Mid(NomeMatrice, aperturaquadre + 1, (chiusuraquadre - aperturaquadre) - 1))) + 1)
                prossimachiusuraquadre = aperturaquadre - 1
            Else
                ContaElementiArray = 1
                Exit Do
            End If
        Loop Until prossimachiusuraquadre <= 0


    End Function


    ''' <summary>
    ''' NetSerializer needs every type it meets to be registered when the serializer is built, so
    ''' the element type and the target's array type are both listed. The stream must contain a
    ''' whole ElfObjectType_ECT array; any failure returns False and leaves TargetData unchanged.
    ''' </summary>
    Private Function DeserializzaDati(ByVal SerializedSource As Byte(), ByRef TargetData() As ElfObjectType_ECT) As Boolean

        Try

            Dim MioTypeList As New List(Of Type)
            MioTypeList.Add(GetType(ElfObjectType))
            ' TargetData must not be Nothing, since its runtime type is read here; the callers
            ' pass arrays that start empty.
            MioTypeList.Add(TargetData.GetType)

            Dim MioSerializer As New NetSerializer.Serializer(MioTypeList)

            Using MioStream As New MemoryStream(SerializedSource)
                TargetData = DirectCast(MioSerializer.Deserialize(MioStream), ElfObjectType_ECT())
            End Using

            Return True


        Catch ex As Exception


            Return False

        End Try
    End Function


    'dichiara la classe come "IDisposable" e allora c'e' il codice che implementa il "dispose"
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
        End If
        Me.disposed = True
    End Sub

    ''' <summary>
    ''' Goes through the overridable overload so a derived class can add its own cleanup, then skips
    ''' finalization.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    '------------------------------------------------------------------------------------------------------------------
    'OR.11.258---------------------------------------------------------------------------------------------------------
    Public Function LoadElfForOrigin(ByVal Remotable32AgentInterfaceObject As Remotable32AgentInterface.IRemotable32AgentInterface, ByVal AutomaticValidationIsEnabledFlag As Boolean, ByVal NomeFileCompleto As String, ByVal ExcludedPrefixesList As List(Of String), ByVal useIncludedAddressRangesList As Boolean, ByVal IncludedAddressRangesList As List(Of AddressRange), ByVal ArrayGroupingFlag As Boolean, ByVal NomeVarDaIndividuare As String, ByVal SizeVarDaIndividuare As Integer, ByRef VarDaIndividuare As String, ByRef AddressOfVarDaIndividuare As Long) As Boolean

        'inizializzo il max array
        ReDim ListaVariabiliElfOriginale(0)
        ' Rebuilds the same state as LoadElfForValidation, with no enable flag and no
        ' cached-lookup shortcut, so it reloads on every call; each step below matches that
        ' method.
        ReDim ListaVariabiliElfOriginaleFirstArray(0)
        ReDim ListaVariabiliElfOriginaleCompatta(0)

        'OR.10.479-------------------------------------------------------------------------------------------------------

        'OR.12.835 uso stringhe normali anziche ECT
        InizializzaAlberoNavigazione()

        VariableMap.Clear()

        ' On failure the message has already been shown and the lists stay at one default entry
        ' each.
        If Not CaricaVariabiliElf(Remotable32AgentInterfaceObject, NomeFileCompleto, ExcludedPrefixesList, useIncludedAddressRangesList, IncludedAddressRangesList, ArrayGroupingFlag, NomeVarDaIndividuare, SizeVarDaIndividuare, VarDaIndividuare, AddressOfVarDaIndividuare) Then
            Dim VARIABILIPERERRORE As Integer
            VARIABILIPERERRORE = TMPListaVariabiliElfOriginale.Length
            Return False
        End If
        'OR.12.834 fine--------------------------------------------------------------------------------

        ReDim ListaVariabiliElfOriginale(TMPListaVariabiliElfOriginale.Length - 1)
        ReDim ListaVariabiliElfOriginaleFirstArray(TMPListaVariabiliElfOriginale.Length - 1)
        ReDim ListaVariabiliElfOriginaleCompatta(TMPListaVariabiliElfOriginale.Length - 1)

        Array.Copy(TMPListaVariabiliElfOriginale, ListaVariabiliElfOriginale, TMPListaVariabiliElfOriginale.Length)


        Dim NumeroListaVariabiliElfOriginaleCompatta As Integer = -1

        ' Same folding as in LoadElfForValidation: all-zero array elements open compact entries
        ' and later elements are counted onto the latest one.
        For CountIndici = 0 To ListaVariabiliElfOriginale.Length - 1

            ListaVariabiliElfOriginaleFirstArray(CountIndici) = False

            If ListaVariabiliElfOriginale(CountIndici).DaDll.Name IsNot Nothing Then

                If Not VariableMap.ContainsKey(ListaVariabiliElfOriginale(CountIndici).DaDll.Name) Then

                    VariableMap.Add(ListaVariabiliElfOriginale(CountIndici).DaDll.Name, CountIndici)

                    'OR.12.85b
                    Dim NomeVar = ListaVariabiliElfOriginale(CountIndici).DaDll.Name.Replace("][", "")

                    Dim indexInizioArray = NomeVar.IndexOf("[")

                    If indexInizioArray > -1 Then 'se è array

                        Dim isFirstArray = True

                        Do
                            Dim indexFineArray = NomeVar.IndexOf("]", indexInizioArray)

                            If indexFineArray > -1 Then
                                Dim stringaPartSimbolNum = NomeVar.Substring(indexInizioArray + 1, indexFineArray - indexInizioArray - 1)
                                Dim stringaPartSimbolNumZeri As New String("0"c, indexFineArray - indexInizioArray - 1)
                                If stringaPartSimbolNum = stringaPartSimbolNumZeri Then
                                    'continua ad esaminare se # di [0]
                                Else
                                    'non è primo array
                                    isFirstArray = False
                                    ListaVariabiliElfOriginaleCompatta(NumeroListaVariabiliElfOriginaleCompatta).ArrayElementsCount += 1
                                    ListaVariabiliElfOriginaleCompatta(NumeroListaVariabiliElfOriginaleCompatta).LastName = ListaVariabiliElfOriginale(CountIndici).DaDll.Name
                                    Exit Do
                                End If
                            Else
                                isFirstArray = False
                                Exit Do
                            End If

                            indexInizioArray = NomeVar.IndexOf("[", indexFineArray)

                        Loop While indexInizioArray > -1

                        If isFirstArray Then
                            NumeroListaVariabiliElfOriginaleCompatta += 1

                            ListaVariabiliElfOriginaleCompatta(NumeroListaVariabiliElfOriginaleCompatta).oggettobase = ListaVariabiliElfOriginale(CountIndici)
                            ListaVariabiliElfOriginaleCompatta(NumeroListaVariabiliElfOriginaleCompatta).ArrayElementsCount = 1
                            ListaVariabiliElfOriginaleFirstArray(CountIndici) = True
                        End If

                    Else


                        NumeroListaVariabiliElfOriginaleCompatta += 1
                        ListaVariabiliElfOriginaleCompatta(NumeroListaVariabiliElfOriginaleCompatta).oggettobase = ListaVariabiliElfOriginale(CountIndici)
                        ListaVariabiliElfOriginaleFirstArray(CountIndici) = True
                    End If


                End If

            End If

        Next

        ' With no compact entry the counter is -1 and the array becomes empty.
        ReDim Preserve ListaVariabiliElfOriginaleCompatta(NumeroListaVariabiliElfOriginaleCompatta)

        If CostruisciAlberoNavigazione() Then   '8899
            ElfIsLoaded = True
            Return True
        End If

        Return False

    End Function


    ''' <summary>
    ''' OR.10.478
    ''' In questa fase va fatta un opportuna ricerca di variabili pertinenti elf e filtrate.
    ''' </summary>
    ''' <returns>Ritorna True se è andata a buon fine</returns>
    ''' <remarks></remarks>

    Private Function CaricaVariabiliElf(ByVal AgenteRemoto As Remotable32AgentInterface.IRemotable32AgentInterface, ByVal NomeFileCompleto As String, ByVal ExcludedPrefixesList As List(Of String), ByVal useIncludedAddressRangesList As Boolean, ByVal IncludedAddressRangesList As List(Of AddressRange), ByVal ArrayGroupingFlag As Boolean, ByVal NomeVarDaIndividuare As String, ByVal SizeVarDaIndividuare As Integer, ByRef VarDaIndividuare As String, ByRef AddressOfVarDaIndividuare As Int64) As Boolean

        ' NumeroSimboli and CodiceStato are filled only on the remote-agent path below.
        Dim NumeroSimboli As Integer
        Dim CodiceStato As Integer

        ' Kind detection: a file starting with EST whose first byte is not 127 is an EST array
        ' file, and one starting with !<arch> (the ar archive signature) is a library. Anything
        ' else keeps FORMAT_NOTELF and goes to the ELF/DWARF readers.
        Dim tipofile As ElfFileKind = ElfFileKind.FORMAT_NOTELF
        Try
            Dim mioFile As FileStream
            mioFile = New FileStream(NomeFileCompleto, FileMode.Open, FileAccess.Read)

            Dim FinoA3 As Long = mioFile.Length - 1
            Dim ArrayTypeDetection As Byte()

            ' FinoA3 is the last byte offset: above 2 means at least 4 bytes, above 6 at least 8;
            ' shorter files skip that check.
            If FinoA3 > 2 Then
                Try
                    ReDim ArrayTypeDetection(3)
                    mioFile.Position = 0
                    mioFile.Read(ArrayTypeDetection, 0, 4)
                    If Not ArrayTypeDetection(0) = 127 Then
                        If ArrayTypeDetection(0) = ASCASCII("E") And ArrayTypeDetection(1) = ASCASCII("S") And ArrayTypeDetection(2) = ASCASCII("T") Then
                            tipofile = ElfFileKind.FORMAT_ESTARRAY
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
            If FinoA3 > 6 Then
                Try
                    ReDim ArrayTypeDetection(6)
                    mioFile.Position = 0
                    mioFile.Read(ArrayTypeDetection, 0, 7)
                    ' Encoding.Default is the system ANSI code page, enough for the ASCII
                    ' signature.
                    If System.Text.Encoding.Default.GetString(ArrayTypeDetection) = "!<arch>" Then
                        tipofile = ElfFileKind.FORMAT_LIBRARY
                    End If
                Catch ex As Exception
                End Try
            End If

            ' A file that cannot be opened returns False with no message.
            mioFile.Close()
        Catch ex As Exception
            Return False
        End Try

        Final = False

        ' EST files go straight to the remote agent; everything else is tried with the DWARF
        ' readers first.
        If tipofile = ElfFileKind.FORMAT_ESTARRAY Then
            Final = True
        Else

            Final = False 'file ELF DWARF
            Dim ErrorMessage As String = ""

            Dim myC0 As ELF.Consts.DWARF_ANALYSIS_RESULTCODE = AnalizzaFile(tipofile, NomeFileCompleto, ExcludedPrefixesList, useIncludedAddressRangesList, IncludedAddressRangesList, NomeVarDaIndividuare, AddressOfVarDaIndividuare, VarDaIndividuare, ErrorMessage)

            Select Case myC0
                Case ELF.Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS
                    Final = False
                ' When the DWARF reader cannot open the file, the remote agent is tried next
                ' instead of failing.
                Case ELF.Consts.DWARF_ANALYSIS_RESULTCODE.ERROR_fopenCode
                    Final = True
                Case ELF.Consts.DWARF_ANALYSIS_RESULTCODE.ELF_VERSION_UNMANAGED_ERROR
                    MsgBox("Unmanaged ELF version " & ErrorMessage & ". Managed versions are: 1,2,3,4", MsgBoxStyle.Exclamation, "ELF analysis")
                    Return False
                Case ELF.Consts.DWARF_ANALYSIS_RESULTCODE.FORMAT_NOTELF_ERROR
                    MsgBox("Non-ELF format", MsgBoxStyle.Exclamation, "ELF analysis")
                    Return False
                Case ELF.Consts.DWARF_ANALYSIS_RESULTCODE.FORMAT_NOTLIBRARY_ERROR
                    MsgBox("Unable to extract object files from library", MsgBoxStyle.Exclamation, "ELF analysis")
                    Return False
                Case ELF.Consts.DWARF_ANALYSIS_RESULTCODE.RESULT_FILE_UNREADABLE_ERROR
                    MsgBox("An error occurred while reading the analysis result", MsgBoxStyle.Exclamation, "ELF analysis")
                    Return False
                Case ELF.Consts.DWARF_ANALYSIS_RESULTCODE.RESULT_FILE_SIZE_LIMIT_EXCEEDED_ERROR
                    MsgBox("Data size exceeds limits", MsgBoxStyle.Exclamation, "ELF analysis")
                    Return False
                Case ELF.Consts.DWARF_ANALYSIS_RESULTCODE.RESULT_FILE_HEADER_SIZE_LIMIT_EXCEEDED_ERROR
                    MsgBox("Header size exceeds limits", MsgBoxStyle.Exclamation, "ELF analysis")
                    Return False
                Case ELF.Consts.DWARF_ANALYSIS_RESULTCODE.UNHANDLED_ERROR
                    MsgBox("Unhandled error " & ErrorMessage, MsgBoxStyle.Exclamation, "ELF analysis")
                    Return False
                Case Else
                    MsgBox("Unhandled error", MsgBoxStyle.Exclamation, "ELF analysis")
                    Return False
            End Select

        End If

        ' The DWARF path has already filled TMPListaVariabiliElfOriginale, so only the lookup
        ' cache is updated, even when the value found is empty.
        If Final = False Then 'se file in formato ELF DWARF

            If Not NomeVarDaIndividuare = "" Then

                MyNomeVarDaIndividuare = NomeVarDaIndividuare
                MyVarDaIndividuare = VarDaIndividuare
                MyAddressOfVarDaIndividuare = AddressOfVarDaIndividuare

            End If


            MyElfoLetto = True
            Return True

        End If

        ' Its Boolean result is not consulted; the decision rests on CodiceStato and
        ' NumeroSimboli, which stay 0 if the agent does not set them, leading to the zero-symbol
        ' message.
        Dim RisultatoAnalisi As Boolean = AnalizzaConAgenteRemoto(AgenteRemoto, tipofile = ElfFileKind.FORMAT_ESTARRAY, NomeFileCompleto, useIncludedAddressRangesList, IncludedAddressRangesList, ArrayGroupingFlag, NomeVarDaIndividuare, SizeVarDaIndividuare, VarDaIndividuare, AddressOfVarDaIndividuare, NumeroSimboli, CodiceStato)

        ' Codes 1 to 6 describe file problems and stop the load with a message.
        Select Case CodiceStato
            Case 1
                MsgBox("Error: " & CStr(CodiceStato) & vbCrLf & "Null file name", MsgBoxStyle.Exclamation, "ELF analysis")
                Return False
            Case 2
                MsgBox("Error: " & CStr(CodiceStato) & vbCrLf & "Can't find file: " & NomeFileCompleto, MsgBoxStyle.Exclamation, "ELF analysis")
                Return False
            Case 3
                MsgBox("Error: " & CStr(CodiceStato) & vbCrLf & "File " & NomeFileCompleto & " is empty", MsgBoxStyle.Exclamation, "ELF analysis")
                Return False
            Case 4
                MsgBox("Error: " & CStr(CodiceStato) & vbCrLf & "File " & NomeFileCompleto & " is corrupted", MsgBoxStyle.Exclamation, "ELF analysis")
                Return False
            Case 5
                MsgBox("Error: " & CStr(CodiceStato) & vbCrLf & "File " & NomeFileCompleto & " does not contain any section", MsgBoxStyle.Exclamation, "ELF analysis")
                Return False
            Case 6
                MsgBox("Error: " & CStr(CodiceStato) & vbCrLf & "File " & NomeFileCompleto & " does not contain any valid debug section", MsgBoxStyle.Exclamation, "ELF analysis")
                Return False
            Case 0
        End Select

        ' A clean status with no symbols is still a failure, since the lists would be empty.
        If NumeroSimboli = 0 Then
            MsgBox("Error: Status is ok but symbol count is 0.", MsgBoxStyle.Exclamation, "ELF analysis")
            Return False
        End If

        ' Code 7 means the symbols loaded but the requested variable was not found, and the load
        ' fails with a message.
        Select Case CodiceStato
            Case 0
                Return True
            Case 7
                MsgBox("Custom error: " & CStr(CodiceStato) & vbCrLf & "Can't find var " & NomeVarDaIndividuare, MsgBoxStyle.Exclamation, "ELF analysis")
                Return False
        End Select

        MsgBox("Custom error: " & CStr(CodiceStato) & vbCrLf & "Analyzer returned unrecognized error.", MsgBoxStyle.Exclamation, "ELF analysis")
        Return False

    End Function

    ''' <summary>
    ''' Asks the remote agent for all variables of an EST file or an ELF/DWARF file, receiving them
    ''' as parallel arrays (name, address, sizes, bit fields, type, static flag, module, function).
    ''' It caches the requested variable's value, then filters the symbols by address range, size,
    ''' bit layout and float width, optionally merges _ECT0/_ECT1/_ECT2 arrays into one _ECT
    ''' sequence, and writes plain symbols then statics into TMPListaVariabiliElfOriginale. It
    ''' returns True only for status 0 with symbols.
    ''' </summary>
    Private Function AnalizzaConAgenteRemoto(ByVal AgenteRemoto As Remotable32AgentInterface.IRemotable32AgentInterface, ByVal FormatoEstArray As Boolean, ByVal NomeFileCompleto As String, ByVal useIncludedAddressRangesList As Boolean, ByVal IncludedAddressRangesList As List(Of AddressRange), ByVal ArrayGroupingFlag As Boolean, ByVal NomeVarDaIndividuare As String, ByVal SizeVarDaIndividuare As Integer, ByRef VarDaIndividuare As String, ByRef AddressOfVarDaIndividuare As Int64, ByRef NumeroSimboli As Integer, ByRef CodiceStato As Integer) As Boolean

        Dim IndirizzoTrovato As Integer
        Dim ParametroAnalisi As Integer
        Dim UltimoIndiceECT0 As Integer
        Dim PosizioneTMP As Integer

        '--------------------------------------------------------------------------------
        Dim ArrayResult() As Byte
        ' The value buffer has SizeVarDaIndividuare bytes, with at least one byte when the size is
        ' 0.
        Dim DimensioneRisultato As Integer = SizeVarDaIndividuare
        If DimensioneRisultato = 0 Then
            ReDim ArrayResult(0)
        Else
            ReDim ArrayResult(DimensioneRisultato - 1)
        End If


        Dim SymbolsNames() As String = New String() {}
        Dim SymbolsAddresses() As Int64 = New Int64() {}
        Dim SymbolsByteSize() As Int64 = New Int64() {}
        Dim SymbolsBitOffset() As Int64 = New Int64() {}
        Dim SymbolsBitSize() As Int64 = New Int64() {}
        Dim SymbolsBitValue() As Byte = New Byte() {}
        Dim ElfTypes() As Byte = New Byte() {}
        Dim SymbolsStaticFlags() As Byte = New Byte() {}
        Dim SymbolsModuleName() As String = New String() {}
        Dim SymbolsFunctionName() As String = New String() {}

        ' A False reply or an exception from either agent call returns False before any output is
        ' used.
        If FormatoEstArray Then
            Try
                If Not AgenteRemoto.Remote_est_doAnalysisAllVars(NomeFileCompleto, ParametroAnalisi, NumeroSimboli, NomeVarDaIndividuare, ArrayResult, DimensioneRisultato, IndirizzoTrovato, CodiceStato, SymbolsNames, SymbolsAddresses, SymbolsByteSize, SymbolsBitOffset, SymbolsBitSize, SymbolsBitValue, ElfTypes, SymbolsStaticFlags, SymbolsModuleName, SymbolsFunctionName) Then

                    Return False

                End If
            Catch ex As Exception
                Return False
            End Try

        Else
            Try
                If Not AgenteRemoto.Remote_dwarf_doAnalysisAllVars(NomeFileCompleto, ParametroAnalisi, NumeroSimboli, NomeVarDaIndividuare, ArrayResult, DimensioneRisultato, IndirizzoTrovato, CodiceStato, SymbolsNames, SymbolsAddresses, SymbolsByteSize, SymbolsBitOffset, SymbolsBitSize, SymbolsBitValue, ElfTypes, SymbolsStaticFlags, SymbolsModuleName, SymbolsFunctionName) Then
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End If

        ' The value is decoded as code page 1252 over SizeVarDaIndividuare bytes, so a size of 0
        ' gives an empty string before cleaning.
        If NomeVarDaIndividuare <> "" Then

            VarDaIndividuare = Encoding.GetEncoding(1252).GetString(ArrayResult, 0, SizeVarDaIndividuare)
            VarDaIndividuare = PULISCI_STRINGA(VarDaIndividuare, False, False)
            AddressOfVarDaIndividuare = IndirizzoTrovato

            ' The found address counts only inside an included range (bounds inclusive) or when
            ' ranges are off; otherwise the outputs and the cache are cleared.
            Dim TestaInclusione As Boolean = False

            If Not useIncludedAddressRangesList Then

                TestaInclusione = True

            Else

                Dim range As AddressRange

                For Each range In IncludedAddressRangesList

                    If AddressOfVarDaIndividuare >= range.startAddress And AddressOfVarDaIndividuare <= range.endAddress Then
                        TestaInclusione = True

                        Exit For

                    End If

                Next

            End If

            If TestaInclusione Then
                MyNomeVarDaIndividuare = NomeVarDaIndividuare
                MyVarDaIndividuare = VarDaIndividuare
                MyAddressOfVarDaIndividuare = AddressOfVarDaIndividuare
            Else
                VarDaIndividuare = ""
                AddressOfVarDaIndividuare = 0
                MyNomeVarDaIndividuare = ""
                MyVarDaIndividuare = ""
                MyAddressOfVarDaIndividuare = 0
            End If


        End If

        ' Set before the status is checked, so a failing status still leaves MyElfoLetto True.
        MyElfoLetto = True


        Select Case CodiceStato

            Case 1
                Return False

            Case 2
                Return False

            Case 3
                Return False

            Case 4
                Return False

            Case 5
                Return False

            Case 6
                Return False

        End Select

        ' With no symbols nothing is rebuilt and False is returned, leaving
        ' TMPListaVariabiliElfOriginale as it was.
        Select Case NumeroSimboli
            Case 0
            Case Else
                ' Plain and static entries are gathered apart, each array sized for the worst case
                ' of every symbol going there.
                Dim Tempor(NumeroSimboli - 1) As ElfObjectType_ECT

                Dim Tempor2(NumeroSimboli - 1) As ElfObjectType_ECT

                Dim CountGood As Integer = -1
                Dim CountStatic As Integer = -1
                Dim OldStringa As String = ""

                'OR.12.34---------------------------------------------------------------------------------------------
                Dim StringaTMP As String
                'OR.12.34 fine----------------------------------------------------------------------------------------

                For i = 0 To NumeroSimboli - 1

                    Dim NewElfObject As ElfObjectType
                    NewElfObject.Name = SymbolsNames(i)
                    ' CUInt narrows the Int64 values from the agent to the UInt32 fields.
                    NewElfObject.Address = CUInt(SymbolsAddresses(i))
                    NewElfObject.byteSize = CUInt(SymbolsByteSize(i))
                    NewElfObject.bitOffset = CUInt(SymbolsBitOffset(i))
                    NewElfObject.bitSize = CUInt(SymbolsBitSize(i))
                    NewElfObject.flagBitValue = SymbolsBitValue(i)
                    NewElfObject.flagELFVarType = ElfTypes(i)
                    NewElfObject.flagStatic = SymbolsStaticFlags(i)
                    NewElfObject.moduleName = SymbolsModuleName(i)
                    NewElfObject.functionName = SymbolsFunctionName(i)

                    ' Symbols outside every included range are dropped when ranges are in use.
                    Dim TestaInclusione As Boolean = False

                    If Not useIncludedAddressRangesList Then

                        TestaInclusione = True

                    Else

                        Dim range As AddressRange

                        For Each range In IncludedAddressRangesList

                            If NewElfObject.Address >= range.startAddress And NewElfObject.Address <= range.endAddress Then

                                TestaInclusione = True

                                Exit For

                            End If

                        Next

                    End If

                    If TestaInclusione Then


                        ' Kept: a non-zero size, and either no bit field or a bit field covering
                        ' whole bytes from offset 0. So a 1-byte field with bitOffset 0 and
                        ' bitSize 8 stays and a 3-bit field goes. 8-byte entries of type 3 are
                        ' dropped.
                        Dim ScartaFloat As Boolean = ((NewElfObject.byteSize = 8 And NewElfObject.flagELFVarType = 3))

                        If NewElfObject.byteSize > 0 And (NewElfObject.flagBitValue = 0 Or (NewElfObject.bitOffset = 0 And NewElfObject.bitSize = NewElfObject.byteSize * 8)) And ScartaFloat = False Then


                            ' Merging relies on symbol order: _ECT0 elements come first in
                            ' ascending order, and the counters carry over from one symbol to the
                            ' next.
                            If ArrayGroupingFlag Then

                                'OR.12.849------------------------------------------------------------------------------------------------------
                                If NewElfObject.Name.Contains("_ECT") Then
                                    'OR.12.850---------------------------------------------------------------------------------------------------
                                    If Not NewElfObject.Name.StartsWith("_ECT") Then
                                        'OR.12.850 fine---------------------------------------------------------------------------------------------

                                        If NewElfObject.Name.Contains("_ECT0[") Then

                                            Dim PosizionePartenzaNumero As Integer = 0
                                            Dim PosizioneFinaleNumero As Integer = 0


                                            ' UltimoIndiceECT0 keeps the last _ECT0 index, and the base
                                            ' name is recorded at index 0.
                                            UltimoIndiceECT0 = CInt(Val(EstrapolaStringaFraDelimitatoriSemplificato(NewElfObject.Name, "_ECT0[", "]", PosizionePartenzaNumero, PosizioneFinaleNumero)))


                                            NewElfObject.Name = NewElfObject.Name.Replace("_ECT0[", "_ECT[")

                                            If UltimoIndiceECT0 = 0 Then
                                                ' The base name is taken only at index 0, so a run
                                                ' that does not start at 0 keeps an earlier base
                                                ' name.
                                                OldStringa = NewElfObject.Name.Substring(0, PosizionePartenzaNumero - 5 - 1)
                                            End If


                                        ElseIf NewElfObject.Name.Contains("_ECT1[") And UltimoIndiceECT0 > 0 Then  'su ECT1 e succesivi devo verificare che sia un array


                                            Dim PosizionePartenzaNumero2 As Integer = 0
                                            Dim PosizioneFinaleNumero2 As Integer = 0


                                            ' PosizioneTMP holds the _ECT1 index; an _ECT1 run
                                            ' follows only a finished _ECT0 run whose last index
                                            ' is above 0.
                                            PosizioneTMP = CInt(Val(EstrapolaStringaFraDelimitatoriSemplificato(NewElfObject.Name, "_ECT1[", "]", PosizionePartenzaNumero2, PosizioneFinaleNumero2)))

                                            StringaTMP = NewElfObject.Name.Substring(0, PosizionePartenzaNumero2 - 5 - 1)

                                            If OldStringa = StringaTMP Then

                                                ' _ECT1 indices continue after the _ECT0 ones. With
                                                ' _ECT0[0..3] (UltimoIndiceECT0 3), _ECT1[2] becomes _ECT[6].
                                                NewElfObject.Name = NewElfObject.Name.Substring(0, PosizionePartenzaNumero2 - 5 - 1) & "_ECT[" & Trim(Str(UltimoIndiceECT0 + 1 + PosizioneTMP)) & "]"
                                            Else
                                                ' A different base name resets the counters and
                                                ' leaves this name as it is.
                                                UltimoIndiceECT0 = 0
                                                PosizioneTMP = 0
                                                OldStringa = ""
                                            End If

                                        ElseIf NewElfObject.Name.Contains("_ECT2[") And UltimoIndiceECT0 > 0 And PosizioneTMP > 0 Then

                                            Dim PosizionePartenzaNumero2 As Integer = 0
                                            Dim PosizioneFinaleNumero2 As Integer = 0


                                            ' The _ECT2 index read here does not set the new
                                            ' number: PosizioneTMP is raised by one for each
                                            ' entry. With _ECT0[0..3] and _ECT1[0..2], _ECT2[0]
                                            ' becomes _ECT[7] and _ECT2[1] becomes _ECT[8].
                                            Dim IndiceECT2 As Integer = CInt(Val(EstrapolaStringaFraDelimitatoriSemplificato(NewElfObject.Name, "_ECT2[", "]", PosizionePartenzaNumero2, PosizioneFinaleNumero2)))

                                            StringaTMP = NewElfObject.Name.Substring(0, PosizionePartenzaNumero2 - 5 - 1)

                                            If OldStringa = StringaTMP Then

                                                PosizioneTMP = PosizioneTMP + 1
                                                NewElfObject.Name = NewElfObject.Name.Substring(0, PosizionePartenzaNumero2 - 5 - 1) & "_ECT[" & Trim(Str(UltimoIndiceECT0 + 1 + PosizioneTMP)) & "]"
                                            Else
                                                UltimoIndiceECT0 = 0
                                                PosizioneTMP = 0
                                                OldStringa = ""
                                            End If


                                        End If
                                        'OR.12.850-----------------------------------------------------------------------------------------------------------------------------
                                    Else
                                        ' Names starting with _ECT, and below names without _ECT,
                                        ' end any merge run.
                                        UltimoIndiceECT0 = 0
                                        PosizioneTMP = 0
                                        OldStringa = ""
                                    End If
                                    'OR.12.850 fine------------------------------------------------------------------------------------------------------------------------
                                Else
                                    UltimoIndiceECT0 = 0
                                    PosizioneTMP = 0
                                    OldStringa = ""
                                End If
                                'OR.12.849 fine-------------------------------------------------------------------------------------------------------------------------

                            End If

                            ' A static symbol gets the qualified name STATIC_module.function.name,
                            ' with spaces in the module turned into underscores. Module main c,
                            ' function f and name cnt give STATIC_main_c.f.cnt; MyCleanName keeps
                            ' the unqualified name.
                            If NewElfObject.flagStatic = 1 Then

                                CountStatic = CountStatic + 1

                                Tempor2(CountStatic).MyCleanName = (NewElfObject.Name)

                                Dim StringaStatic As String = "STATIC_"

                                If NewElfObject.moduleName <> "" Then
                                    StringaStatic = StringaStatic & Replace(NewElfObject.moduleName, " ", "_")
                                End If


                                If NewElfObject.functionName <> "" Then
                                    StringaStatic = StringaStatic & "." & NewElfObject.functionName
                                End If


                                If NewElfObject.Name = "" Then
                                Else
                                    StringaStatic = StringaStatic & "." & NewElfObject.Name
                                End If

                                NewElfObject.Name = StringaStatic
                                Tempor2(CountStatic).DaDll = NewElfObject
                            Else
                                ' A non-static symbol keeps its name as both the name and
                                ' MyCleanName.
                                CountGood = CountGood + 1
                                Tempor(CountGood).MyCleanName = (NewElfObject.Name)
                                Tempor(CountGood).DaDll = NewElfObject
                            End If

                        End If
                    End If
                Next


                'OR.12.834-----------------------------------------------------------------------------------------------------
                If FormatoEstArray Then
                    ' Results are released on the agent once copied; this happens only when
                    ' symbols were returned.
                    AgenteRemoto.Remote_est_clearAnalysisResult()
                Else
                    AgenteRemoto.Remote_dwarf_clearAnalysisResult()
                End If
                'OR.12.834 fine------------------------------------------------------------------------------------------------


                'OR.11.260-------------------------------------------------------------------------------------------------------------------------------------------
                ReDim TMPListaVariabiliElfOriginale(CountGood + 1 + ((CountStatic + 1) - 1))

                ' The list was sized for both groups, upper bound CountGood + 1 + CountStatic: 5
                ' plain and 2 static entries (CountGood 4, CountStatic 1) give upper bound 6, with
                ' the statics at 5 and 6 after every plain entry.
                For CountGoodBis = 0 To CountGood
                    TMPListaVariabiliElfOriginale(CountGoodBis) = Tempor(CountGoodBis)

                Next

                Dim EbureCount As Integer = CountGood + 1
                For CountGoodBis3 = 0 To CountStatic
                    TMPListaVariabiliElfOriginale(EbureCount) = Tempor2(CountGoodBis3)
                    EbureCount = EbureCount + 1

                Next

                ' Status 7 still fills the list but returns False; any other status after the
                ' checks above reaches the final False.
                Select Case CodiceStato
                    Case 0
                        Return True
                    Case 7
                        Return False
                End Select

        End Select

        Return False

    End Function


    ''' <summary>
    ''' FORMAT_NOTELF is the starting kind and stays for every file that is neither EST nor an
    ''' archive; such files go to the ELF/DWARF readers.
    ''' </summary>
    Private Enum ElfFileKind As Integer
        FORMAT_ESTARRAY = 0
        FORMAT_NOTELF = 1
        FORMAT_LIBRARY = 2
    End Enum

    ''' <summary>
    ''' Returns False once the stream is open and True when the constructor throws; the open stream
    ''' goes back through MioStream for the caller to close.
    ''' </summary>
    Private Function ApriFileStream(ByVal NomeFile As String, ByRef MioStream As IO.FileStream, ByVal Modalita As IO.FileMode, ByVal Accesso As IO.FileAccess) As Boolean

        Try
            MioStream = New IO.FileStream(NomeFile, Modalita, Accesso)
            Return False

        Catch ex As Exception
            Return True
        End Try
    End Function


    ''' <summary>
    ''' Runs the DWARF analysis on one ELF file, or on every object file of an ar library. Each file
    ''' goes to the in-process reader when the process is 64-bit or the file is under 1,000,000
    ''' bytes, otherwise to the external reader. Results go into TMPListaVariabiliElfOriginale and
    ''' the lookup outputs, and the return value is the first failing code or SUCCESS.
    ''' </summary>
    Private Function AnalizzaFile(ByVal tipofile As ElfFileKind, ByVal NomeFileCompleto As String, ByVal ExcludedPrefixesList As List(Of String), ByVal useIncludedAddressRangesList As Boolean, ByVal IncludedAddressRangesList As List(Of AddressRange), ByVal NomeVarDaIndividuare As String, ByRef AddressOfVarDaIndividuare As Long, ByRef OutputVarname As String, ByRef ErrorMessage As String) As ELF.Consts.DWARF_ANALYSIS_RESULTCODE

        Dim bres As ELF.Consts.DWARF_ANALYSIS_RESULTCODE = ELF.Consts.DWARF_ANALYSIS_RESULTCODE.UNHANDLED_ERROR

        Select Case tipofile


            Case Is = ElfFileKind.FORMAT_LIBRARY


                Dim tempFolder As String = ""
                Dim res1 As ECTSCUILibraryAC.CircularProgressForm = Nothing

                Try

                    ' A random name in the temp directory, with its extension part and any
                    ' trailing dots removed, gives a private extraction folder.
                    tempFolder = Path.Combine(Path.GetTempPath(), Path.ChangeExtension(Path.GetRandomFileName(), "")).Trim("."c)

                    Directory.CreateDirectory(tempFolder)

                    ' Members are extracted with the ar tool from the data folder; a False result
                    ' is reported as FORMAT_NOTLIBRARY_ERROR.
                    Dim extracted As Boolean = TorriRix.Ar.ExtractFile(Path.Combine(Folders.GET_Directory_Data_ECT(""), "bin", "ar.exe"), NomeFileCompleto, tempFolder)

                    If extracted Then

                        ' Only .o members are analysed; with none, the loop is skipped and the
                        ' result is SUCCESS with an empty list.
                        Dim filenames As String() = Directory.GetFiles(tempFolder, "*.o")
                        bres = ELF.Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS

                        ' Starts empty so the union below builds the list from the members alone.
                        TMPListaVariabiliElfOriginale = New ElfObjectType_ECT() {}

                        res1 = New ECTSCUILibraryAC.CircularProgressForm
                        res1.SetMaximum(100)
                        res1.SetValue(0)
                        res1.Show()

                        Dim oldvaluePercent As Integer = 0
                        Dim currentValuePercent As Integer

                        Dim fileCounter As Long = 0
                        Dim filesCount As Long = filenames.Length

                        For Each fileName In filenames

                            Dim vars() As ElfObjectType_ECT = {}
                            Dim vAddr As Long = 0

                            Dim vname As String = ""


                            Dim elfRes As ELF.Consts.DWARF_ANALYSIS_RESULTCODE = ELF.Consts.DWARF_ANALYSIS_RESULTCODE.UNHANDLED_ERROR


                            ' IntPtr.Size 8 means a 64-bit process; a 32-bit process reads files
                            ' from 1,000,000 bytes up in the external program.
                            If IntPtr.Size = 8 Or FileLen(fileName) < 1000000 Then

                                ' Each member runs without its own progress bar, because the form
                                ' here shows progress across members.
                                elfRes = AnalizzaElfInProcesso(fileName, False, ExcludedPrefixesList, useIncludedAddressRangesList, IncludedAddressRangesList, NomeVarDaIndividuare, vAddr, vname, vars, ErrorMessage)

                            Else

                                elfRes = AnalizzaElfInProcessoEsterno(fileName, False, ExcludedPrefixesList, useIncludedAddressRangesList, IncludedAddressRangesList, NomeVarDaIndividuare, vAddr, vname, vars, ErrorMessage)

                            End If


                            Select Case elfRes = ELF.Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS

                                Case True
                                    ' A later member that finds the variable overwrites an earlier
                                    ' one's address and value.
                                    If vAddr > 0 Then
                                        AddressOfVarDaIndividuare = vAddr
                                        OutputVarname = vname
                                    End If

                                    If vars.Count > 0 Then
                                        ' Enumerable.Union appends the member's entries, dropping
                                        ' items equal to ones already present.
                                        TMPListaVariabiliElfOriginale = TMPListaVariabiliElfOriginale.Union(vars).ToArray
                                    End If

                                ' The first failing member stops the loop, and its code becomes
                                ' the result.
                                Case False
                                    bres = elfRes

                                    Exit For


                            End Select

                            fileCounter = fileCounter + 1

                            ' Progress is per member: with 3 members it moves to 33, 67 and 100,
                            ' and the form is updated only when the percentage rises.
                            currentValuePercent = CInt((fileCounter / filesCount) * 100)

                            If currentValuePercent > oldvaluePercent Then

                                oldvaluePercent = currentValuePercent

                                res1.SetValue(oldvaluePercent)

                            End If


                        Next
                        oldvaluePercent = 100

                        res1.SetValue(oldvaluePercent)

                        ' A short pause keeps the full bar visible before the form closes.
                        Threading.Thread.Sleep(150)
                        res1.Close()
                        res1.Dispose()
                        res1 = Nothing

                    Else
                        bres = ELF.Consts.DWARF_ANALYSIS_RESULTCODE.FORMAT_NOTLIBRARY_ERROR
                    End If

                Catch ex As Exception

                    ErrorMessage = ex.Message

                    If res1 IsNot Nothing Then
                        res1.Close()
                        res1.Dispose()
                        res1 = Nothing
                    End If

                    bres = ELF.Consts.DWARF_ANALYSIS_RESULTCODE.UNHANDLED_ERROR

                End Try

                ' The extraction folder is removed after success or failure, files first and then
                ' the folder itself.
                If tempFolder <> "" Then

                    If Directory.Exists(tempFolder) Then

                        For Each fileDaEliminare As String In Directory.EnumerateFiles(tempFolder, "*", SearchOption.AllDirectories)

                            File.Delete(fileDaEliminare)

                        Next

                        Directory.Delete(tempFolder, True)

                    End If

                End If

            Case Else
                ' A single file shows its own progress; its entries go straight into
                ' TMPListaVariabiliElfOriginale.
                If IntPtr.Size = 8 Or FileLen(NomeFileCompleto) < 1000000 Then
                    bres = AnalizzaElfInProcesso(NomeFileCompleto, True, ExcludedPrefixesList, useIncludedAddressRangesList, IncludedAddressRangesList, NomeVarDaIndividuare, AddressOfVarDaIndividuare, OutputVarname, TMPListaVariabiliElfOriginale, ErrorMessage)

                Else
                    bres = AnalizzaElfInProcessoEsterno(NomeFileCompleto, True, ExcludedPrefixesList, useIncludedAddressRangesList, IncludedAddressRangesList, NomeVarDaIndividuare, AddressOfVarDaIndividuare, OutputVarname, TMPListaVariabiliElfOriginale, ErrorMessage)

                End If

        End Select

        Return bres


    End Function

    ''' <summary>
    ''' Loads the file with ELFReader.Load2 and returns its code when it is not SUCCESS; otherwise
    ''' Dwarf_analyzer applies the prefix and range filters and fills the lookup outputs and
    ''' dataArray.
    ''' </summary>
    Private Function AnalizzaElfInProcesso(ByVal NomeFileCompleto As String, ByVal ShowProgress As Boolean, ByVal ExcludedPrefixesList As List(Of String), ByVal useIncludedAddressRangesList As Boolean, ByVal IncludedAddressRangesList As List(Of AddressRange), ByVal NomeVarDaIndividuare As String, ByRef AddressOfVarDaIndividuare As Long, ByRef OutputVarname As String, ByRef dataArray As ElfObjectType_ECT(), ByRef ErrorMessage As String) As ELF.Consts.DWARF_ANALYSIS_RESULTCODE
        Dim analyzeErrorCode As ELF.Consts.DWARF_ANALYSIS_RESULTCODE = ELF.Consts.DWARF_ANALYSIS_RESULTCODE.UNHANDLED_ERROR
        Dim elfLetto As ELF.IELF = Nothing
        analyzeErrorCode = ELF.ELFReader.Load2(NomeFileCompleto, elfLetto)
        If Not analyzeErrorCode = ELF.Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS Then
            Return analyzeErrorCode
        End If
        Dim analyzer As New ELF.Dwarf_analyzer(NomeFileCompleto, elfLetto, ExcludedPrefixesList, useIncludedAddressRangesList, IncludedAddressRangesList)
        analyzeErrorCode = analyzer.Analyze(NomeVarDaIndividuare, AddressOfVarDaIndividuare, OutputVarname, ErrorMessage, dataArray, ShowProgress)
        Return analyzeErrorCode
    End Function

    ''' <summary>
    ''' Runs the external reader through a named memory-mapped file. The request is an XML DataSet
    ''' with schema, holding one MainData row (input file, symbol name, empty output fields, range
    ''' flag, progress flag) plus the ExcludedPrefix and IncludedRange tables, written as a
    ''' length-prefixed block at offset 0. After the run the result XML is read from offset 0 and
    ''' the serialized variables from offset 20000, each with an Int32 length in front. Both lists
    ''' are enumerated, so neither may be Nothing.
    ''' </summary>
    Private Sub EseguiLettoreElfEsterno(ByVal NomeFileCompleto As String, ByVal ShowProgress As Boolean, ByVal ExcludedPrefixesList As List(Of String), ByVal useIncludedAddressRangesList As Boolean, ByVal IncludedAddressRangesList As List(Of AddressRange), ByVal NomeVarDaIndividuare As String, ByRef analyzeErrorCode As ELF.Consts.DWARF_ANALYSIS_RESULTCODE, ByRef ResultData As Byte(), ByRef ConfigData As Byte())
        ' Outputs start as UNHANDLED_ERROR and empty arrays, so an early return leaves nothing
        ' stale.
        analyzeErrorCode = ELF.Consts.DWARF_ANALYSIS_RESULTCODE.UNHANDLED_ERROR
        ReDim ResultData(-1)
        ReDim ConfigData(-1)
        Dim MioDataColumn As DataColumn
        Dim MioDataSet As New DataSet With {.DataSetName = "elf"}
        Dim MioDataTable As New DataTable With {.TableName = "MainData"}
        MioDataColumn = New DataColumn("fileName", Type.GetType("System.String"))
        MioDataTable.Columns.Add(MioDataColumn)
        MioDataColumn = New DataColumn("idSymbolName", Type.GetType("System.String"))
        MioDataTable.Columns.Add(MioDataColumn)
        MioDataColumn = New DataColumn("idSymbolAddress", Type.GetType("System.Int64"))
        MioDataTable.Columns.Add(MioDataColumn)
        MioDataColumn = New DataColumn("idSymbolValue", Type.GetType("System.String"))
        MioDataTable.Columns.Add(MioDataColumn)
        MioDataColumn = New DataColumn("idErrorDetail", Type.GetType("System.String"))
        MioDataTable.Columns.Add(MioDataColumn)
        MioDataColumn = New DataColumn("useIncludedAddressRangesList", Type.GetType("System.Boolean"))
        MioDataTable.Columns.Add(MioDataColumn)
        MioDataColumn = New DataColumn("resultFileName", Type.GetType("System.String"))
        MioDataTable.Columns.Add(MioDataColumn)
        MioDataColumn = New DataColumn("showProgress", Type.GetType("System.Boolean"))
        MioDataTable.Columns.Add(MioDataColumn)
        Dim MioDataRow As DataRow = MioDataTable.NewRow
        MioDataRow.Item("fileName") = NomeFileCompleto
        MioDataRow.Item("idSymbolName") = NomeVarDaIndividuare
        ' Output columns start with neutral values so the schema written below holds every column
        ' the result reader expects.
        MioDataRow.Item("idSymbolAddress") = 0
        MioDataRow.Item("idSymbolValue") = ""
        MioDataRow.Item("idErrorDetail") = ""
        MioDataRow.Item("useIncludedAddressRangesList") = useIncludedAddressRangesList
        MioDataRow.Item("resultFileName") = ""
        MioDataRow.Item("showProgress") = ShowProgress
        MioDataTable.Rows.Add(MioDataRow)
        MioDataSet.Tables.Add(MioDataTable)
        Dim MioDataTable2 As New DataTable With {.TableName = "ExcludedPrefix"}
        MioDataColumn = New DataColumn("prefix", Type.GetType("System.String"))
        MioDataTable2.Columns.Add(MioDataColumn)
        Dim currentString As String
        For Each currentString In ExcludedPrefixesList
            MioDataRow = MioDataTable2.NewRow
            MioDataRow.Item("prefix") = currentString
            MioDataTable2.Rows.Add(MioDataRow)
        Next
        MioDataSet.Tables.Add(MioDataTable2)
        Dim MioDataTable3 As New DataTable With {.TableName = "IncludedRange"}
        MioDataColumn = New DataColumn("startAddress", Type.GetType("System.UInt32"))
        MioDataTable3.Columns.Add(MioDataColumn)
        MioDataColumn = New DataColumn("endAddress", Type.GetType("System.UInt32"))
        MioDataTable3.Columns.Add(MioDataColumn)
        Dim currentRange As AddressRange
        For Each currentRange In IncludedAddressRangesList
            MioDataRow = MioDataTable3.NewRow
            MioDataRow.Item("startAddress") = currentRange.startAddress
            MioDataRow.Item("endAddress") = currentRange.endAddress
            MioDataTable3.Rows.Add(MioDataRow)
        Next
        MioDataSet.Tables.Add(MioDataTable3)
        Dim stringWriter As New System.IO.StringWriter
        ' WriteSchema keeps the column types, such as Int64 for the address and UInt32 for the
        ' range bounds, for whoever reads the XML.
        MioDataSet.WriteXml(stringWriter, XmlWriteMode.WriteSchema)
        Dim responseString As String = stringWriter.ToString
        ' Code page 65001 is UTF-8, the same one LeggiRisultatoAnalisi decodes with.
        Dim configurationData() As Byte = System.Text.Encoding.GetEncoding(65001).GetBytes(responseString)
        MioDataTable.Dispose()
        MioDataTable2.Dispose()
        MioDataTable3.Dispose()
        MioDataSet.Dispose()
        ' The tick count gives the mapping its name and is also passed on the command line, so the
        ' program can find the same mapping.
        Dim runId As String = Environment.TickCount.ToString()
        Dim maxFileHeaderSizeBytes As Integer = 20000
        Dim maxFileSizeBytes As Integer = 30000000
        ' The mapping has 30,000,000 bytes: the result XML area covers offsets 0 to 19,999 and the
        ' variable data starts at 20,000.
        Using MioMemoryMappedFile As MemoryMappedFile = System.IO.MemoryMappedFiles.MemoryMappedFile.CreateNew("_elfxml_" & runId & "_", maxFileSizeBytes)
            Using MioMemoryMappedViewAccessor As MemoryMappedViewAccessor = MioMemoryMappedFile.CreateViewAccessor()
                ' Layout is a 4-byte length then the bytes: a 1,200-byte request puts 1200 at
                ' offset 0 and the XML at 4 to 1,203.
                MioMemoryMappedViewAccessor.Write(0, configurationData.Length)
                MioMemoryMappedViewAccessor.WriteArray(4, configurationData, 0, configurationData.Length)
                ' -m passes the run id, -s the mapping size and -h the size of the result XML
                ' area.
                Dim processParams As String = " -m" & runId & " -s" & maxFileSizeBytes.ToString & " -h" & maxFileHeaderSizeBytes.ToString()
                ' The program's return value is taken as the analysis code; anything other than
                ' SUCCESS leaves the result arrays empty.
                analyzeErrorCode = GallaNor.ProcessAndWindowModule.ExecProcess(Convert.ToString(Folders.GET_Directory_Installation_ECT("")) & "\Bin\RalvaNo.exe", processParams, True)
                If Not analyzeErrorCode = ELF.Consts.DWARF_ANALYSIS_RESULTCODE.SUCCESS Then
                    Return
                End If
                Try
                    ' The result XML overwrites the request in the same area, with its length at
                    ' offset 0.
                    Dim vSize As Integer = MioMemoryMappedViewAccessor.ReadInt32(0)
                    Array.Resize(ResultData, vSize)
                    MioMemoryMappedViewAccessor.ReadArray(4, ResultData, 0, ResultData.Length)
                    ' The variable block starts at the header size: its length at offset 20000 and
                    ' its bytes from 20004.
                    vSize = MioMemoryMappedViewAccessor.ReadInt32(maxFileHeaderSizeBytes + 0)
                    Array.Resize(ConfigData, vSize)
                    MioMemoryMappedViewAccessor.ReadArray(maxFileHeaderSizeBytes + 4, ConfigData, 0, ConfigData.Length)
                Catch ex As Exception
                    ' A length that does not fit the mapping, or any other read error, is reported
                    ' as RESULT_FILE_UNREADABLE_ERROR.
                    analyzeErrorCode = ELF.Consts.DWARF_ANALYSIS_RESULTCODE.RESULT_FILE_UNREADABLE_ERROR
                End Try
            End Using
        End Using
    End Sub

End Class
End Namespace
