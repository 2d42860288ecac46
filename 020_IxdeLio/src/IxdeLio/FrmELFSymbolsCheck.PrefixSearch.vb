' Fills two search grids with the ELF symbols whose names begin with a typed prefix and that lie
' inside the device's ELF check address window. It marks the symbols already named in the device's
' ELF check table, chooses a current row, and colours the NewName box by whether the prefix is an
' exact symbol name. The brute search scans the flat symbol list. The other search scans the
' compacted list and, when nothing starts with the prefix, asks elfo.Naviga2 to resolve the name
' as a child or array element. Both searches build a throwaway DataTable inside a DataSet, bind it
' to their panel's grid and end by calling VerificaAbilitazioneComandoAggiorna.
Imports DeviceContext
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports ECTDbClassLibrary.ElfClass
Imports GallaNor.CommonModuleAC
Imports LandaVik.DataSetUtilitiesModule
Imports LandaVik.StringModule

Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck
    Inherits Form

    ''' <summary>
    ''' Brute search over every entry of elfo.ListaVariabiliElfOriginale. It ignores
    ''' NomeDiversoDaDatabase and always sizes against the SizeLab value.
    ''' </summary>
    Public Sub AggiornaListaVariabiliBruta_Prefisso(ByVal Prefisso As String, ByVal NomeDiversoDaDatabase As Boolean)
        ' The count stays "0" when the prefix is empty, because the rest of the update only runs
        ' for a non-empty prefix.
        _bruteSearchPanel.ResultsCount.Text = "0"

        ' aggiorna le ricerca
        Dim MaxRow As Long = Val(_bruteSearchPanel.MaxResultCount.Text)
        ' Val returns 0 for text that is empty or not numeric, so "abc" or "0" both fall back to a
        ' limit of 100, and the box is rewritten to show it.
        If MaxRow < 1 Then
            MaxRow = 100
            _bruteSearchPanel.MaxResultCount.Text = "100"
        End If

        Dim Col, Dimensione, Riga As Integer

        ' An empty prefix only hides the grid. NewName keeps whatever colour it had.
        If Prefisso = "" Then
            _bruteSearchPanel.ListaElfa.Visible = False
        Else
            _bruteSearchPanel.ListaElfa.Visible = True
            ' prima riga corrente: riga che rende verde il nome
            ' seconda riga corrente: prima riga utilizzata
            Dim RigaConNomeEsatto As Boolean = False
            Dim DSFiltrato As New DataSet

            ' The table is added to DSFiltrato before the Using block ends, and all later reads go
            ' through DSFiltrato.Tables!ListaBruta.
            Using DTLista As New DataTable("ListaBruta")

                Dim DCVar As DataColumn

                'elenco columns
                DCVar = AggiungiCampo(Brute_Colonna_VAR_Used, DataTypeEnum.adBSTR, Nothing)
                DCVar.Caption = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT112", Nothing)
                DTLista.Columns.Add(DCVar)

                DCVar = AggiungiCampo(Brute_Colonna_VAR_name, DataTypeEnum.adBSTR, Nothing)
                DCVar.Caption = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT100", Nothing)
                DTLista.Columns.Add(DCVar)

                DCVar = AggiungiCampo(Brute_Colonna_VAR_address, DataTypeEnum.adBSTR, Nothing)
                DCVar.Caption = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT101", Nothing)
                DTLista.Columns.Add(DCVar)

                DCVar = AggiungiCampo(Brute_Colonna_VAR_size, DataTypeEnum.adSmallInt, Nothing)
                DCVar.Caption = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT102", Nothing)
                DTLista.Columns.Add(DCVar)

                DCVar = AggiungiCampo(Brute_Colonna_VAR_ELFVarType, DataTypeEnum.adBSTR, Nothing)
                DCVar.Caption = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT103", Nothing)
                DTLista.Columns.Add(DCVar)


                If Prefisso <> "" Then


                    Dim i As Integer

                    For i = 0 To UBound(elfo.ListaVariabiliElfOriginale)
                        ' Both bounds of the window are inclusive, so a symbol sitting exactly at
                        ' the minimum or the maximum address is kept.
                        If elfo.ListaVariabiliElfOriginale(i).DaDll.Address >= ActiveDevice.CurrentDevice.ELFCheck_indirizzoMinimo And _
                            elfo.ListaVariabiliElfOriginale(i).DaDll.Address <= ActiveDevice.CurrentDevice.ELFCheck_indirizzoMassimo Then
                            ' InStr returning 1 means the prefix sits at the very start of the
                            ' name. A match later in the name does not count.
                            If InStr(elfo.ListaVariabiliElfOriginale(i).DaDll.Name, Prefisso) = 1 Then
                                If elfo.ListaVariabiliElfOriginale(i).DaDll.Name = Prefisso Then
                                    DTLista.Rows.Clear()
                                End If
                                Dim RigaLista As DataRow
                                RigaLista = DTLista.NewRow
                                RigaLista.Item(Brute_Colonna_VAR_name) = elfo.ListaVariabiliElfOriginale(i).DaDll.Name
                                ' The address is stored as text with a "0x" prefix. It is parsed
                                ' back with ValEsa only in the compacted search.
                                RigaLista.Item(Brute_Colonna_VAR_address) = "0x" & FixedSizeAddressHex(elfo.ListaVariabiliElfOriginale(i).DaDll.Address, 4)
                                RigaLista.Item(Brute_Colonna_VAR_size) = CStr(elfo.ListaVariabiliElfOriginale(i).DaDll.byteSize)
                                RigaLista.Item(Brute_Colonna_VAR_ELFVarType) = CStr(elfo.ListaVariabiliElfOriginale(i).DaDll.flagELFVarType).Trim
                                DTLista.Rows.Add(RigaLista)
                                If elfo.ListaVariabiliElfOriginale(i).DaDll.Name = Prefisso Then
                                    Exit For
                                End If
                            End If
                        End If
                        ' This check runs for every scanned entry, not only for matches. Rows are
                        ' added one at a time, so with MaxRow 100 the scan stops right after the
                        ' 100th row and later symbols, even an exact match, are never seen.
                        If DTLista.Rows.Count = MaxRow Then
                            Exit For
                        End If
                    Next

                End If
                ' aggiungo la dt alla ds
                DSFiltrato.Tables.Add(DTLista)
            End Using

            If DSFiltrato.Tables!ListaBruta.Rows.Count > 100 Then
                _bruteSearchPanel.ListaElfa.Visible = False
                Me.Cursor = Cursors.WaitCursor
            End If
            Dim RigaNomeEsattoTrovata As Integer = -1
            Dim prima_riga_utilizzata As Integer = -1
            ' This loop marks rows already used in the check table. It stops at the exact-name
            ' row, which after the clear above is the only row anyway.
            For Riga = 0 To DSFiltrato.Tables!ListaBruta.Rows.Count - 1
                Dim FiltroAggiuntivo As String = ""
                ' The table's current view filter is ANDed in, so a row counts as used only if a
                ' matching FactoryName is also visible under that filter.
                If ActiveDevice.CurrentDevice.ELFCheck_Table.DefaultView.RowFilter <> "" Then
                    FiltroAggiuntivo = " AND " & ActiveDevice.CurrentDevice.ELFCheck_Table.DefaultView.RowFilter
                End If
                ' The expression compares FactoryName with the symbol name, wrapped in single
                ' quotes.
                Dim righetrovate() As DataRow = ActiveDevice.CurrentDevice.ELFCheck_Table.Select("FactoryName = '" & CStr(DSFiltrato.Tables!ListaBruta.Rows(Riga).Item(Brute_Colonna_VAR_name)) & "'" & FiltroAggiuntivo)
                If righetrovate.Length > 0 Then
                    'colore utilizzato
                    DSFiltrato.Tables!ListaBruta.Rows(Riga).Item(Brute_Colonna_VAR_Used) = "X"
                    ' This is overwritten on each used row, so it ends as the index of the last
                    ' used row seen. The row after it becomes the default selection.
                    prima_riga_utilizzata = Riga
                End If
                ' Only the exact row supplies the size and column used for resizing. Dimensione
                ' and Col stay 0 otherwise.
                If Prefisso = CStr(DSFiltrato.Tables!ListaBruta.Rows(Riga).Item(Brute_Colonna_VAR_name)) Then
                    RigaConNomeEsatto = True
                    RigaNomeEsattoTrovata = Riga
                    Dimensione = Val(DSFiltrato.Tables!ListaBruta.Rows(Riga).Item(Brute_Colonna_VAR_size))
                    Col = 1
                    Exit For
                End If
            Next
            ' crea la lista di ordinamenti ordinati iniziali
            Dim ListaOrdinamentiOrdinati As New List(Of String)
            ' An empty sort list is passed, so the grid is bound with no initial ordering.
            CollegaTabellaAGriglia_conOrdinamento(DSFiltrato.Tables!ListaBruta, _bruteSearchPanel.ListaElfa, ListaOrdinamentiOrdinati)
            ' nasconde il campo type o logsize
            _bruteSearchPanel.ListaElfa.Columns(Brute_Colonna_VAR_ELFVarType).Visible = False
            _bruteSearchPanel.AdattaColonne()
            ' Selection prefers the exact row. Otherwise it takes the row after the last used one.
            ' With no used row, -1 + 1 selects row 0 when any row exists.
            If RigaNomeEsattoTrovata >= 0 Then
                _bruteSearchPanel.ListaElfa.CurrentCell = _bruteSearchPanel.ListaElfa.Rows(RigaNomeEsattoTrovata).Cells(Brute_Colonna_VAR_name)
            Else
                If prima_riga_utilizzata + 1 < _bruteSearchPanel.ListaElfa.Rows.Count Then
                    _bruteSearchPanel.ListaElfa.CurrentCell = _bruteSearchPanel.ListaElfa.Rows(prima_riga_utilizzata + 1).Cells(Brute_Colonna_VAR_name)
                End If
            End If
            ' scongela

            If DSFiltrato.Tables!ListaBruta.Rows.Count > 100 Then
                Me.Cursor = Cursors.Default
                _bruteSearchPanel.ListaElfa.Visible = True
            End If
            ' Green plus resizing happens only for an exact match. The reference value is
            ' Val(SizeLab.Text), and the exact row's size is passed as both sizes.
            If RigaConNomeEsatto Then
                NewName.BackColor = Color.LightGreen

                ' ridimensiona rispetto alla riga di prefisso
                Dim ValoreDiRifreimento As Integer = Val(SizeLab.Text)
                SistemaSizeArray(Dimensione, Dimensione, Col, 1, ValoreDiRifreimento)
            Else
                NewName.BackColor = Color.Red

            End If
            ' The count is read from the bound grid rather than from the table.
            _bruteSearchPanel.ResultsCount.Text = Trim(Str(_bruteSearchPanel.ListaElfa.Rows.Count))
            VerificaAbilitazioneComandoAggiorna()
        End If

    End Sub

    ''' <summary>
    ''' Forwards unchanged to the prefix variant.
    ''' </summary>
    Public Sub AggiornaListaVariabiliIndice0(ByVal Chiave As String, ByVal NomeDiversoDaDatabase As Boolean)
        AggiornaListaVariabiliIndice0_prefisso(Chiave, NomeDiversoDaDatabase)
    End Sub

    ''' <summary>
    ''' Searches the compacted symbol list, where an array appears once with its element count and
    ''' last element name. It falls back to elfo.Naviga2 for names that are not top-level symbols,
    ''' then sizes against either the current check-table row or the symbol's own extent.
    ''' </summary>
    Public Sub AggiornaListaVariabiliIndice0_prefisso(ByVal Prefisso As String, ByVal NomeDiversoDaDatabase As Boolean)
        Dim TrovatoArray As Boolean = False
        Dim TrovatoNonArray As Boolean = False
        Dim lastElement As String = ""
        ' prima riga corrente: riga che rende verde il nome
        ' seconda riga corrente: prima riga utilizzata
        Dim RigaConNomeEsatto As Boolean = False
        ' Used only for the case-insensitive row search when several rows are returned.
        Dim PrefissoInMaiuscolo As String = UCase(Prefisso)


        ' An empty prefix resets NewName to the normal control colour and hides the grid, leaving
        ' the count text untouched.
        If Prefisso = "" Then
            ' disabilita modifiche 
            NewName.BackColor = Color.FromKnownColor(KnownColor.Control)
            _elfVariables.ListaElfa.Visible = False
        Else

            _elfVariables.ListaElfa.Visible = True

            ' aggiorna le ricerca
            _elfVariables.ResultsCount.Text = "0"
            ' Same fallback as the brute search: a non-numeric or non-positive limit becomes 100.
            Dim MaxRow As Long = Val(_elfVariables.MaxResultCount.Text)
            If MaxRow < 1 Then
                MaxRow = 100
                _elfVariables.MaxResultCount.Text = "100"
            End If


            ' aggiunge la colonna Used
            Dim DSFiltrato As New DataSet
            ' This one object is overwritten for each match. After the scan it describes the last
            ' symbol examined, or what Naviga2 filled, and the sizing code below reads it.
            Dim FiglioNavigato As ELFChildType
            FiglioNavigato = New ELFChildType
            FiglioNavigato.NewName = ""
            Using DTLista As New DataTable("ListaCompleta")
                Dim DCVar As DataColumn

                'elenco columns
                DCVar = AggiungiCampo(Brute_Colonna_VAR_Used, DataTypeEnum.adBSTR, Nothing)
                DCVar.Caption = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT112", Nothing)
                DTLista.Columns.Add(DCVar)

                DCVar = AggiungiCampo(Brute_Colonna_VAR_name, DataTypeEnum.adBSTR, Nothing)
                DCVar.Caption = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT100", Nothing)
                DTLista.Columns.Add(DCVar)

                DCVar = AggiungiCampo(Brute_Colonna_VAR_address, DataTypeEnum.adBSTR, Nothing)
                DCVar.Caption = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT101", Nothing)
                DTLista.Columns.Add(DCVar)

                DCVar = AggiungiCampo(Brute_Colonna_VAR_size, DataTypeEnum.adSmallInt, Nothing)
                DCVar.Caption = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT102", Nothing)
                DTLista.Columns.Add(DCVar)

                ' Compared with the brute table, this one adds an element count and the last
                ' element's name.
                DCVar = AggiungiCampo("arrayelementscount", DataTypeEnum.adSmallInt, Nothing)
                DCVar.Caption = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT106", Nothing)
                DTLista.Columns.Add(DCVar)

                DCVar = AggiungiCampo(Brute_Colonna_VAR_ELFVarType, DataTypeEnum.adBSTR, Nothing)
                DCVar.Caption = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT103", Nothing)
                DTLista.Columns.Add(DCVar)

                DCVar = AggiungiCampo("lastElement", DataTypeEnum.adBSTR, Nothing)
                DCVar.Caption = VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TXT104", Nothing)
                DTLista.Columns.Add(DCVar)

                If Prefisso <> "" Then


                    Dim i As Integer

                    For i = 0 To elfo.ListaVariabiliElfOriginaleCompatta.Length - 1
                        If elfo.ListaVariabiliElfOriginaleCompatta(i).oggettobase.DaDll.Address >= ActiveDevice.CurrentDevice.ELFCheck_indirizzoMinimo And _
                            elfo.ListaVariabiliElfOriginaleCompatta(i).oggettobase.DaDll.Address <= ActiveDevice.CurrentDevice.ELFCheck_indirizzoMassimo Then
                            ' String.StartsWith is case-sensitive, so "speed" does not match
                            ' "Speed".
                            If elfo.ListaVariabiliElfOriginaleCompatta(i).oggettobase.DaDll.Name.StartsWith(Prefisso) Then

                                FiglioNavigato.Originale.DaDll.Address = elfo.ListaVariabiliElfOriginaleCompatta(i).oggettobase.DaDll.Address
                                FiglioNavigato.Originale.DaDll.Name = elfo.ListaVariabiliElfOriginaleCompatta(i).oggettobase.DaDll.Name
                                FiglioNavigato.Originale.DaDll.byteSize = elfo.ListaVariabiliElfOriginaleCompatta(i).oggettobase.DaDll.byteSize
                                FiglioNavigato.Originale.DaDll.flagELFVarType = elfo.ListaVariabiliElfOriginaleCompatta(i).oggettobase.DaDll.flagELFVarType
                                FiglioNavigato.NewName = elfo.ListaVariabiliElfOriginaleCompatta(i).oggettobase.DaDll.Name
                                FiglioNavigato.NewNameAddress = elfo.ListaVariabiliElfOriginaleCompatta(i).oggettobase.DaDll.Address
                                ' A count of zero or less is stored as 1, so a scalar is treated
                                ' as a one-element array in the later size products.
                                If elfo.ListaVariabiliElfOriginaleCompatta(i).ArrayElementsCount > 0 Then
                                    FiglioNavigato.ArrayElementsCount = elfo.ListaVariabiliElfOriginaleCompatta(i).ArrayElementsCount
                                Else
                                    FiglioNavigato.ArrayElementsCount = 1
                                End If
                                ' When the entry names a last element, its address is looked up
                                ' through VariableMap in the flat list. Otherwise the first
                                ' element is also the last, so the span computed later equals one
                                ' element's byte size.
                                If Not elfo.ListaVariabiliElfOriginaleCompatta(i).LastName Is Nothing Then
                                    FiglioNavigato.LastName = elfo.ListaVariabiliElfOriginaleCompatta(i).LastName
                                    FiglioNavigato.LastNameAddress = elfo.ListaVariabiliElfOriginale(elfo.VariableMap(FiglioNavigato.LastName)).DaDll.Address

                                Else
                                    FiglioNavigato.LastName = FiglioNavigato.NewName
                                    FiglioNavigato.LastNameAddress = FiglioNavigato.NewNameAddress

                                End If
                                ' The limit is tested before adding, and only for entries that
                                ' match. Once MaxRow rows exist, the next match, even an exact
                                ' one, ends the scan without being added.
                                If DTLista.Rows.Count = MaxRow Then
                                    Exit For
                                End If
                                ' An exact match replaces all earlier rows and ends the scan, so
                                ' the table then holds that single row.
                                If FiglioNavigato.Originale.DaDll.Name = Prefisso Then
                                    DTLista.Rows.Clear()
                                    AggiungiElementoElfAListADataSet(FiglioNavigato, DTLista)
                                    Exit For
                                Else
                                    AggiungiElementoElfAListADataSet(FiglioNavigato, DTLista)
                                End If
                            End If
                        End If
                    Next
                End If

                ' Only when no top-level symbol matched does the code try to resolve the prefix
                ' through navigation.
                If DTLista.Rows.Count = 0 And MaxRow > 0 Then


                    ' dovrà cercarlo tra i figli, in ogni caso il nuovo nome dovrà essere rimesso a ''

                    Dim indiceFigliotrovato As Integer = -1
                    ' NewName is cleared before navigation, so the last examined symbol's name
                    ' cannot be mistaken for a navigated result.
                    FiglioNavigato.NewName = ""


                    Dim CercaSoloConPrefissoSeBofferZeroXizzato As Boolean = True

                    Dim JetSearchOptions As Integer = 2

                    ' The search options and the prefix-only flag depend on which device table is
                    ' being checked. Channels and CalibrationValues each get their own option
                    ' value and turn the flag off; every other table keeps 2 and True.
                    Select Case ActiveDevice.CurrentDevice.ELFCheck_Table.TableName
                        Case "Channels"
                            JetSearchOptions = 8
                            CercaSoloConPrefissoSeBofferZeroXizzato = False
                        Case "CalibrationValues"
                            JetSearchOptions = 4
                            CercaSoloConPrefissoSeBofferZeroXizzato = False
                        Case Else
                            ' lascia stare
                    End Select

                    ' After this call the code reads indiceFigliotrovato, lastElement and
                    ' FiglioNavigato as the navigation results.
                    elfo.Naviga2(Prefisso, _
                                 CercaSoloConPrefissoSeBofferZeroXizzato, _
                                 JetSearchOptions, indiceFigliotrovato, _
                                 lastElement, FiglioNavigato)

                    ' A navigated child is listed only when an index was found and lastElement
                    ' equals the prefix exactly.
                    If indiceFigliotrovato > -1 And Not TrovatoArray And Not TrovatoNonArray Then
                        If lastElement = Prefisso Then
                            AggiungiElementoElfAListADataSet(FiglioNavigato, DTLista)

                        End If
                    End If

                End If
                ' qui basta trasferirli alla tabella
                DSFiltrato.Tables.Add(DTLista)
            End Using

            If DSFiltrato.Tables!ListaCompleta.Rows.Count > 100 Then
                _elfVariables.ListaElfa.Visible = False
                Me.Cursor = Cursors.WaitCursor
            End If
            Dim RigaNomeEsattoTrovata As Integer = -1

            ' A single row may still be a prefix match, such as "SpeedMax" for "Speed". Only an
            ' exact name turns NewName green. Names have "].SL[" rewritten to "][", and that
            ' rewritten form is what gets compared.
            If DSFiltrato.Tables!ListaCompleta.Rows.Count = 1 Then
                ' ha trovato il match con questo unico nome

                If CStr(DSFiltrato.Tables!ListaCompleta.Rows(0).Item(Brute_Colonna_VAR_name)) <> Prefisso Then

                    NewName.BackColor = Color.Red


                Else
                    NewName.BackColor = Color.LightGreen
                    RigaConNomeEsatto = True
                    ' ridimensiona rispetto alla riga di prefisso

                    Dim ValoreDiRifreimento As Integer = 1
                    Dim ValoreDiRifreimento2 As Integer = 1
                    ' The span runs from the first element to the end of the last one. With the
                    ' first element at 0x1000, the last at 0x100C and byteSize 4, it is 0x100C + 4
                    ' - 0x1000 = 16. ValoreRegistrato2 is byteSize × count, for example 4 × 4 =
                    ' 16.
                    Dim ValoreRegistrato As Integer = FiglioNavigato.LastNameAddress + FiglioNavigato.Originale.DaDll.byteSize - FiglioNavigato.NewNameAddress
                    Dim ValoreRegistrato2 As Integer = FiglioNavigato.Originale.DaDll.byteSize * FiglioNavigato.ArrayElementsCount
                    ' With no current row in the check grid, both references stay 1. Otherwise the
                    ' size cell is used when the check table has a size column, and the computed
                    ' product when it does not.
                    If Not CurrentTableGrid.CurrentRow Is Nothing Then
                        If ActiveDevice.CurrentDevice.ELFCheck_Table.Columns.Contains(Brute_Colonna_VAR_size) Then
                            ValoreDiRifreimento = CurrentTableGrid.CurrentRow.Cells(Brute_Colonna_VAR_size).Value
                        Else
                            ValoreDiRifreimento = ValoreRegistrato2
                        End If
                    End If
                    ' When the name matches the database, both references take the table value.
                    ' Otherwise the span is one reference and the smaller of product and span is
                    ' the other: span 16 with product 20 gives 16.
                    If Not NomeDiversoDaDatabase Then
                        ValoreDiRifreimento2 = ValoreDiRifreimento
                    Else
                        ValoreDiRifreimento2 = ValoreRegistrato

                        ValoreDiRifreimento = ValoreRegistrato2
                        If ValoreDiRifreimento > ValoreDiRifreimento2 Then
                            ValoreDiRifreimento = ValoreDiRifreimento2
                        End If

                    End If

                    ' The element index passed is taken from the symbol name by GetCurrentIndex.
                    SistemaSizeArray(FiglioNavigato.Originale.DaDll.byteSize, ValoreDiRifreimento2, _
                                     FiglioNavigato.ArrayElementsCount, GetCurrentIndex(FiglioNavigato.NewName), ValoreDiRifreimento)
                    RigaNomeEsattoTrovata = 0
                End If
            ElseIf DSFiltrato.Tables!ListaCompleta.Rows.Count > 1 Then
                'cerca la riga con NOME PREFISSO
                Dim RigaPrincipaleTrovata As Boolean = False
                ' Several rows: the first name equal to the prefix ignoring case is selected, but
                ' only an exact-case match turns NewName green. For example, prefix "speed"
                ' selects row "Speed" and leaves NewName red.
                For RigaRicerca As Integer = 0 To DSFiltrato.Tables!ListaCompleta.Rows.Count - 1
                    If UCase(CStr(DSFiltrato.Tables!ListaCompleta.Rows(RigaRicerca).Item(Brute_Colonna_VAR_name))) = PrefissoInMaiuscolo Then
                        RigaNomeEsattoTrovata = RigaRicerca
                        If CStr(DSFiltrato.Tables!ListaCompleta.Rows(RigaRicerca).Item(Brute_Colonna_VAR_name)) = Prefisso Then
                            RigaPrincipaleTrovata = True
                        End If

                        Exit For
                    End If
                Next
                If RigaPrincipaleTrovata Then


                    NewName.BackColor = Color.LightGreen
                    RigaConNomeEsatto = True
                    ' ridimensiona rispetto alla riga di prefisso
                    Dim ValoreDiRifreimento As Integer = 1
                    Dim ValoreDiRifreimento2 As Integer = 1
                    ' Same sizing rules as the single-row branch; both copies must be changed
                    ' together.
                    Dim ValoreRegistrato As Integer = FiglioNavigato.LastNameAddress + FiglioNavigato.Originale.DaDll.byteSize - FiglioNavigato.NewNameAddress
                    Dim ValoreRegistrato2 As Integer = FiglioNavigato.Originale.DaDll.byteSize * FiglioNavigato.ArrayElementsCount
                    If Not CurrentTableGrid.CurrentRow Is Nothing Then
                        If ActiveDevice.CurrentDevice.ELFCheck_Table.Columns.Contains(Brute_Colonna_VAR_size) Then
                            ValoreDiRifreimento = CurrentTableGrid.CurrentRow.Cells(Brute_Colonna_VAR_size).Value
                        Else
                            ValoreDiRifreimento = ValoreRegistrato2
                        End If
                    End If
                    If Not NomeDiversoDaDatabase Then
                        ValoreDiRifreimento2 = ValoreDiRifreimento
                    Else
                        ValoreDiRifreimento2 = ValoreRegistrato

                        ValoreDiRifreimento = ValoreRegistrato2
                        If ValoreDiRifreimento > ValoreDiRifreimento2 Then
                            ValoreDiRifreimento = ValoreDiRifreimento2
                        End If

                    End If

                    SistemaSizeArray(FiglioNavigato.Originale.DaDll.byteSize, ValoreDiRifreimento2, _
                                     FiglioNavigato.ArrayElementsCount, GetCurrentIndex(FiglioNavigato.NewName), ValoreDiRifreimento)

                Else

                    NewName.BackColor = Color.Red


                End If
            Else
                ' No rows at all, including after navigation, leaves NewName red.
                NewName.BackColor = Color.Red


            End If
            ' Orange overrides green when another row of the check grid, not the current one,
            ' already carries the text in NewName. With no current row, every row is compared.
            If RigaConNomeEsatto Then
                For RigaGriglia = 0 To CurrentTableGrid.Rows.Count - 1
                    If CurrentTableGrid.CurrentRow Is Nothing OrElse RigaGriglia <> CurrentTableGrid.CurrentRow.Index Then
                        If NewName.Text = CStr(CurrentTableGrid.Rows(RigaGriglia).Cells(Brute_Colonna_VAR_name).Value) Then
                            NewName.BackColor = Color.Orange
                            Exit For
                        End If
                    End If
                Next

            End If
            Dim index_riga_con_nome_esatto As Integer = -1
            Dim indexUltimaRigaUsata As Integer = -1
            ' For tables with an OffsetByte column, the row whose address minus the calibration
            ' type's base address equals the stored offset is located. For example, base 0x2000
            ' with offset 8 picks the row at 0x2008.
            If ActiveDevice.CurrentDevice.ELFCheck_Table.Columns.Contains("OffsetByte") Then
                If CurrentTableGrid.Rows.Count > _currentErrorIndex Then
                    Dim ValoreCalDB As Integer = CurrentTableGrid.Rows(_currentErrorIndex).Cells("OffsetByte").Value


                    ' The base address is used only when exactly one CalibrationTypes row has the
                    ' device's calibration type ID.
                    Dim righeCal As DataRow() = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Select("ID = '" & ActiveDevice.CurrentDevice.ELFCheck_CalibrationTypeID & "'")
                    If righeCal.Length = 1 Then
                        Dim addressFulLong As Long = ValEsa(CStr(righeCal(0).Item(Brute_Colonna_VAR_address)))
                        Dim i As Integer
                        For i = 0 To DSFiltrato.Tables!ListaCompleta.Rows.Count - 1
                            Dim addressfullTest As Long = ValEsa(CStr(DSFiltrato.Tables!ListaCompleta.Rows(i).Item(Brute_Colonna_VAR_address)))
                            Dim offsetteorico As Integer = addressfullTest - addressFulLong
                            If offsetteorico = ValoreCalDB Then
                                index_riga_con_nome_esatto = i
                                Exit For
                            End If

                        Next
                    End If

                End If
            End If

            Dim Riga As Integer
            ' Unlike the brute search, every row is checked here. The last used row is recorded
            ' only while no offset row was found.
            For Riga = 0 To DSFiltrato.Tables!ListaCompleta.Rows.Count - 1
                Dim FiltroAggiuntivo As String = ""
                If ActiveDevice.CurrentDevice.ELFCheck_Table.DefaultView.RowFilter <> "" Then
                    FiltroAggiuntivo = " AND " & ActiveDevice.CurrentDevice.ELFCheck_Table.DefaultView.RowFilter
                End If

                Dim righetrovate() As DataRow = ActiveDevice.CurrentDevice.ELFCheck_Table.Select("FactoryName = '" & CStr(DSFiltrato.Tables!ListaCompleta.Rows(Riga).Item(Brute_Colonna_VAR_name)) & "'" & FiltroAggiuntivo)
                If righetrovate.Length > 0 Then
                    'colore utilizzato
                    DSFiltrato.Tables!ListaCompleta.Rows(Riga).Item(Brute_Colonna_VAR_Used) = "X"
                    If index_riga_con_nome_esatto = -1 Then
                        indexUltimaRigaUsata = Riga
                    End If
                End If
            Next
            ' crea la lista di ordinamenti ordinati iniziali
            Dim ListaOrdinamentiOrdinati As New List(Of String)
            ' The list gets its window before it is bound (the load's first search comes before the window is
            ' shown): Mono's DataGridView binds again as its handle is made, rebuilding the columns with their field names.
            Dim listHandle As IntPtr = _elfVariables.ListaElfa.Handle
            CollegaTabellaAGriglia_conOrdinamento(DSFiltrato.Tables!ListaCompleta, _elfVariables.ListaElfa, ListaOrdinamentiOrdinati)
            ' nasconde il campo type o logsize
            _elfVariables.ListaElfa.Columns(Brute_Colonna_VAR_ELFVarType).Visible = False
            _elfVariables.AdattaColonne()

            ' Selection order: exact-name row, then the offset row (only when its index is above
            ' zero), then the row after the last used one, then the first row.
            If RigaNomeEsattoTrovata >= 0 Then
                _elfVariables.ListaElfa.CurrentCell = _elfVariables.ListaElfa.Rows(RigaNomeEsattoTrovata).Cells(Brute_Colonna_VAR_name)
            ElseIf index_riga_con_nome_esatto > 0 Then
                _elfVariables.ListaElfa.CurrentCell = _elfVariables.ListaElfa.Rows(index_riga_con_nome_esatto).Cells(Brute_Colonna_VAR_name)
            ElseIf indexUltimaRigaUsata >= 0 Then
                If indexUltimaRigaUsata + 1 < _elfVariables.ListaElfa.Rows.Count Then
                    _elfVariables.ListaElfa.CurrentCell = _elfVariables.ListaElfa.Rows(indexUltimaRigaUsata + 1).Cells(Brute_Colonna_VAR_name)
                End If
            Else
                If _elfVariables.ListaElfa.Rows.Count > 0 Then
                    _elfVariables.ListaElfa.CurrentCell = _elfVariables.ListaElfa.Rows(0).Cells(Brute_Colonna_VAR_name)
                End If

            End If

            If DSFiltrato.Tables!ListaCompleta.Rows.Count > 100 Then
                Me.Cursor = Cursors.Default
                _elfVariables.ListaElfa.Visible = True
            End If


            ' The count is read from the bound grid rather than from the table.
            _elfVariables.ResultsCount.Text = Trim(Str(_elfVariables.ListaElfa.Rows.Count))

            VerificaAbilitazioneComandoAggiorna()
        End If

    End Sub

    ''' <summary>
    ''' Pairs the n-th "[" with the n-th "]" and returns False when they are adjacent or reversed,
    ''' or when the trimmed text between them changes under the digit-only mask. For example,
    ''' "x[12].y[3]" passes both pairs, and the next search finds neither bracket and returns True.
    ''' For "a[]", "[" at 2 is greater than 3 - 2, so the result is False.
    ''' </summary>
    Public Function CorrettezzaFormaleParentesi(ByVal prefisso As String) As Boolean
        Dim verificaindice As Integer = 0
        Dim verificaindice2 As Integer = 0

        Do
            verificaindice = InStr(verificaindice + 1, prefisso, "[")
            verificaindice2 = InStr(verificaindice2 + 1, prefisso, "]")
            If verificaindice = 0 And verificaindice2 = 0 Then
                Return True
            ElseIf verificaindice > verificaindice2 - 2 Then
                Return False
            End If
            Dim tmp_string As String = Trim(Mid(prefisso, verificaindice + 1, verificaindice2 - (verificaindice + 1)))
            If MASCHERA_INPUT_STRINGA_CUSTOM(tmp_string, "0123456789", "") <> tmp_string Then
                Return False
            End If


        Loop While verificaindice > 0
        Return True

    End Function

    ''' <summary>
    ''' Appends one row to the given table. A name like "a[1].SL[2]" is stored as "a[1][2]". The
    ''' address gets the same "0x" format as the brute search, and the element count and last name
    ''' fill the extra columns.
    ''' </summary>
    Public Sub AggiungiElementoElfAListADataSet(ByVal figliotrovato As ELFChildType, ByRef FullTable As DataTable)
        Dim RigaLista As DataRow
        RigaLista = FullTable.NewRow
        RigaLista.Item(Brute_Colonna_VAR_name) = figliotrovato.NewName.Replace("].SL[", "][")
        RigaLista.Item(Brute_Colonna_VAR_address) = "0x" & FixedSizeAddressHex(figliotrovato.Originale.DaDll.Address, 4)
        RigaLista.Item(Brute_Colonna_VAR_size) = CStr(figliotrovato.Originale.DaDll.byteSize)
        RigaLista.Item("arrayelementscount") = figliotrovato.ArrayElementsCount
        RigaLista.Item("lastElement") = CStr(figliotrovato.LastName)
        RigaLista.Item(Brute_Colonna_VAR_ELFVarType) = CStr(figliotrovato.Originale.DaDll.flagELFVarType).Trim
        FullTable.Rows.Add(RigaLista)


    End Sub

End Class
End Namespace
