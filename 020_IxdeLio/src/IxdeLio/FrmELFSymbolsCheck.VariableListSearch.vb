' Refreshes the form's ELF symbol lists from a search key. AggiornaListaVariabili chooses the
' structured list or the raw search based on the selected tab. It then re-runs the visibility and
' enable checks for the size and array-portion controls. In pattern mode, the raw search keeps ELF
' variables inside the device address window whose names match the escaped key with Like. It
' builds a temporary table, marks rows that also appear in the device's ELF check table under its
' current row filter, binds the table to the grid and selects a row. An exact name match shrinks
' the result to that one symbol, turns NewName green and re-syncs the size controls; otherwise
' NewName turns red.
Imports Remotable32AgentInterface.TraceMessage.MessageType
Imports System.IO

Imports LandaVik
Imports GallaNor

Imports TALDARIO
Imports TALDARIO.DllInteraction
Imports ECTDbClassLibrary.commonfunctions
Imports TorriRix
Imports ECTDbClassLibrary

Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

    '19/02/2010
    Public WithEvents MyObjectsNavigator As System.Windows.Forms.BindingNavigator

    'Colonne comuni

    'Colonne specifiche di questa gestione

    Public Sub AggiornaListaVariabili(ByVal Prefisso As String, ByVal NomeDiversoDaDatabase As Boolean)

        ' The tab named "Strutturata" selects the structured list; every other tab falls through
        ' to the raw search.
        If ListsTabControl.SelectedTab.Name = "Strutturata" Then
            AggiornaListaVariabiliIndice0(Prefisso, NomeDiversoDaDatabase)
        Else
            AggiornaListaVariabiliBruta(Prefisso, NomeDiversoDaDatabase)
        End If
        ' These checks run after either refresh, so control visibility and enablement follow the
        ' list just rebuilt.
        VerificavisibilityUseMaxSize()
        VerificavisibilityLayoutSize()
        VerificaVisibilityArrayPortionScrollBar()
        VerificaAbilitazioneArrayPortionScrollBar()

    End Sub


    Public Sub AggiornaListaVariabiliBruta(ByVal Chiave As String, ByVal NomeDiversoDaDatabase As Boolean)

        ' The checkbox only chooses between the pattern and prefix variants; both receive the same
        ' key and flag.
        If SearchModeRegExp.Checked Then
            AggiornaListaVariabiliBruta_RegExp(Chiave, NomeDiversoDaDatabase)
        Else
            AggiornaListaVariabiliBruta_Prefisso(Chiave, NomeDiversoDaDatabase)
        End If
    End Sub

    ''' <summary>
    ''' An empty key only hides the grid and leaves the count at 0, without touching NewName or the
    ''' size controls.
    ''' </summary>
    Public Sub AggiornaListaVariabiliBruta_RegExp(ByVal Chiave As String, ByVal NomeDiversoDaDatabase As Boolean)
        Dim ReplaceString As String
        Dim NuovoNome As Boolean
        Dim ndVardimensioni, ntiIndex As Integer
        Dim NumeroMassimoDiRisultati As Long

        'contatore del numero di risultati 29/01/2010
        _bruteSearchPanel.ResultsCount.Text = "0"

        'numero massimo di risultati da visualizzare
        NumeroMassimoDiRisultati = CType(Val(_bruteSearchPanel.MaxResultCount.Text), Long)
        ' Val returns 0 for text that is not a number. Blank or invalid entries, zero and
        ' negatives therefore all fall back to 100, and the box is rewritten to show it.
        If NumeroMassimoDiRisultati < 1 Then
            NumeroMassimoDiRisultati = 100
            _bruteSearchPanel.MaxResultCount.Text = "100"
        End If

        If Chiave = "" Then
            _bruteSearchPanel.ListaElfa.Visible = False
        Else

            _bruteSearchPanel.ListaElfa.Visible = True

            ' The Like test below uses the escaped key, while both exact-match checks compare
            ' against the unescaped Chiave.
            ReplaceString = DeviceCalibration.CalibrationImporter.EscapeLikePattern(Chiave)

            NuovoNome = False


            Dim ds1 As DataSet = New DataSet

            Dim ThisColumn As DataColumn


            'Preparazione Lista Standard per la visualizzazione
            '=================================================================
            Using DatiStandardTable As DataTable = New DataTable("ListaBruta")

                ' Column order is Used, name, address, size, ELF type; the type column is filled
                ' but hidden after binding.
                ThisColumn = GallaNor.AggiungiCampo(Brute_Colonna_VAR_Used, 10)
                ThisColumn.Caption = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "TXT112")
                DatiStandardTable.Columns.Add(ThisColumn)

                ThisColumn = GallaNor.AggiungiCampo(Brute_Colonna_VAR_name, 10)
                ThisColumn.Caption = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "TXT100")
                DatiStandardTable.Columns.Add(ThisColumn)

                ThisColumn = GallaNor.AggiungiCampo(Brute_Colonna_VAR_address, 10)
                ThisColumn.Caption = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "TXT101")
                DatiStandardTable.Columns.Add(ThisColumn)

                ThisColumn = GallaNor.AggiungiCampo(Brute_Colonna_VAR_size, 4)
                ThisColumn.Caption = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "TXT102")
                DatiStandardTable.Columns.Add(ThisColumn)

                ThisColumn = GallaNor.AggiungiCampo(Brute_Colonna_VAR_ELFVarType, 10)
                ThisColumn.Caption = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(Generico.SharedVars, "frmELFSymbolsCheck", "TXT103")

                DatiStandardTable.Columns.Add(ThisColumn)


                '05/05/2010 viene ricreata la tabella che contiene il database delle variabili del file di ELF
                'così da eliminare anche variabili messe nel file ldl che non esistono nell'ELF.
                '================================================================================================
                If Chiave <> "" Then

                    'PARTE NUOVA
                    '22/02/2010
                    '======================================

                    For indice As Integer = 0 To UBound(Generico.elfo.ListaVariabiliElfOriginale)

                        ' Only symbols inside the device's ELFCheck address window, bounds
                        ' included, are tested or counted toward the cap.
                        If Generico.elfo.ListaVariabiliElfOriginale(indice).DaDll.Address >= DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_indirizzoMinimo And _
                            Generico.elfo.ListaVariabiliElfOriginale(indice).DaDll.Address <= DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_indirizzoMassimo Then
                            If Generico.elfo.ListaVariabiliElfOriginale(indice).DaDll.Name Like ReplaceString Then

                                'cancella le variabili del DB perchè ho trovato una variabile risultato della
                                'ricerca
                                If Generico.elfo.ListaVariabiliElfOriginale(indice).DaDll.Name = Chiave Then
                                    ' An exact name hit throws away every partial match added
                                    ' before it, and the Exit For below stops the loop. The table
                                    ' therefore ends with that single row; for example, two
                                    ' earlier partial matches leave one row.
                                    DatiStandardTable.Rows.Clear()
                                End If

                                Dim IlRecord As DataRow = DatiStandardTable.NewRow

                                'Campo VarName
                                IlRecord(Brute_Colonna_VAR_name) = Generico.elfo.ListaVariabiliElfOriginale(indice).DaDll.Name

                                'Campo Address
                                IlRecord(Brute_Colonna_VAR_address) = "0x" & FixedSizeAddressHex(Generico.elfo.ListaVariabiliElfOriginale(indice).DaDll.Address, 4)

                                'Campo Size
                                IlRecord(Brute_Colonna_VAR_size) = CType(Generico.elfo.ListaVariabiliElfOriginale(indice).DaDll.byteSize, String)

                                IlRecord(Brute_Colonna_VAR_ELFVarType) = CType(Generico.elfo.ListaVariabiliElfOriginale(indice).DaDll.flagELFVarType, String).Trim


                                DatiStandardTable.Rows.Add(IlRecord)

                                If Generico.elfo.ListaVariabiliElfOriginale(indice).DaDll.Name = Chiave Then
                                    Exit For
                                End If

                            End If

                            ' The cap is checked for every in-range symbol, matched or not. Rows
                            ' grow one at a time, so equality is enough: with a cap of 100 the
                            ' loop stops right after the 100th row.
                            If DatiStandardTable.Rows.Count = NumeroMassimoDiRisultati Then
                                Exit For
                            End If


                        End If

                    Next

                End If

                ' From here on the table is reached through ds1 by the name "ListaBruta".
                ds1.Tables.Add(DatiStandardTable)

            End Using


            ' This threshold is a fixed 100 rows, separate from the result cap; the same test
            ' restores the grid and cursor later.
            If ds1.Tables("ListaBruta").Rows.Count > 100 Then
                'nasconde la lista durante l'aggiornamento per evitare swimming della lista
                _bruteSearchPanel.ListaElfa.Visible = False
                Me.Cursor = Cursors.WaitCursor
            End If

            ' A value of -1 means no exact match and no used row; these two indexes decide which
            ' grid row is selected after binding.
            Dim IndiceVarTrovata As Integer = -1
            Dim IndiceNewVar As Integer = -1
            For indv As Integer = 0 To ds1.Tables("ListaBruta").Rows.Count - 1


                Dim SelectStringPlusRowFilter As String = ""
                ' The device table's current view filter is appended, so a row counts as used only
                ' if it also passes that filter.
                If DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.DefaultView.RowFilter <> "" Then
                    SelectStringPlusRowFilter = " AND " & DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.DefaultView.RowFilter
                End If

                Dim FoundRows As DataRow() = DeviceContext.ActiveDevice.CurrentDevice.ELFCheck_Table.Select(Brute_Colonna_VAR_name & " = '" & CStr(ds1.Tables("ListaBruta").Rows(indv).Item(Brute_Colonna_VAR_name)) & "'" & SelectStringPlusRowFilter)

                'se la riga è stata trovata nel database allora è segnata come usata
                If FoundRows.Length > 0 Then
                    ds1.Tables("ListaBruta").Rows(indv).Item(Brute_Colonna_VAR_Used) = "X"
                    ' Holds the index of the last used row seen so far; the selection later moves
                    ' to the row after it.
                    IndiceNewVar = indv
                End If

                'se è stata cercata una variabile che esiste nel database allora viene preparata la variabile di
                'ingresso per le combo della dimensione 1 e 2 e delle tipologie per il ciclo fino a 3x1
                If Chiave = CStr(ds1.Tables("ListaBruta").Rows(indv).Item(Brute_Colonna_VAR_name)) Then
                    ' An exact match leaves a single row, so this hit happens at index 0 and ends
                    ' the loop.
                    NuovoNome = True
                    IndiceVarTrovata = indv

                    ' Val parses the leading number of the size text; that value is passed as both
                    ' dimension arguments to SistemaSizeArray.
                    ndVardimensioni = CType(Val(ds1.Tables("ListaBruta").Rows(indv).Item(Brute_Colonna_VAR_size)), Integer)
                    ntiIndex = 1
                    Exit For
                End If
            Next

            'PARTE CENTRALE

            Dim ListaVariabiliOrdinata As New List(Of String)
            'visualizzazione della tabella riordinata nella griglia
            CollegaTabellaAGriglia_conOrdinamento(ds1.Tables("ListaBruta"), _bruteSearchPanel.ListaElfa, ListaVariabiliOrdinata)

            _bruteSearchPanel.ListaElfa.Columns(Brute_Colonna_VAR_ELFVarType).Visible = False
            _bruteSearchPanel.AdattaColonne()

            ' Worked example: with no used rows, IndiceNewVar is -1, so row 0 is selected. With 5
            ' grid rows and last used row 4, the test 5 < 5 fails and the current cell is left
            ' unchanged.
            If IndiceVarTrovata >= 0 Then
                _bruteSearchPanel.ListaElfa.CurrentCell = _bruteSearchPanel.ListaElfa.Rows(IndiceVarTrovata).Cells(Brute_Colonna_VAR_name)
            Else
                If IndiceNewVar + 1 < _bruteSearchPanel.ListaElfa.Rows.Count Then
                    _bruteSearchPanel.ListaElfa.CurrentCell = _bruteSearchPanel.ListaElfa.Rows(IndiceNewVar + 1).Cells(Brute_Colonna_VAR_name)
                End If
            End If

            'se è stata nascosta la si rimostra
            If ds1.Tables("ListaBruta").Rows.Count > 100 Then
                Me.Cursor = Cursors.Default
                _bruteSearchPanel.ListaElfa.Visible = True
            End If

            ' NuovoNome is set only by the exact match above, so green means the key is the full
            ' name of an in-range ELF symbol.
            If NuovoNome Then

                NewName.BackColor = Color.LightGreen
                'aggiorna i controlli della dimensione e della tipologia solo se
                'la variabile è già nota al database cioè ha un nome propriamente definito
                'invocare la funzione dopo aver verificato la dimensione scelta dall'utente
                Dim NuovaDimensione As Integer = CType(Val(SizeLab.Text), Integer)
                ' The size typed in SizeLab is read first so SistemaSizeArray can compare it with
                ' the symbol's own size.
                SistemaSizeArray(ndVardimensioni, ndVardimensioni, ntiIndex, 1, NuovaDimensione)

            Else
                NewName.BackColor = Color.Red
            End If


            ' The count is taken from the grid after binding, not from the table.
            _bruteSearchPanel.ResultsCount.Text = Trim(Str(_bruteSearchPanel.ListaElfa.Rows.Count))


            ' Runs for every non-empty key, so the update command follows the new match state.
            VerificaAbilitazioneComandoAggiorna()


        End If 'chiave <> ""


    End Sub


End Class
End Namespace
