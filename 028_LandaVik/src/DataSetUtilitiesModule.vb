Imports System.Windows.Forms

Public Module DataSetUtilitiesModule
#Region "DataTable"


    Public Sub AlterColumnType(ByRef table As DataTable, ByVal columnname As String, ByVal newtype As Type)
        'Step One : preserve column data
        Dim oldcolumn As DataColumn = table.Columns(columnname) ' throws exception if noexistent fields
        Dim newcolumn As DataColumn = New DataColumn(oldcolumn.ColumnName, newtype)
        With newcolumn
            .DefaultValue = oldcolumn.DefaultValue
            ' Renamed before Add so it does not clash with the existing column. A column already
            ' called "_newtmp_" makes Add throw. The rebuilt column ends up last in column order.
            .ColumnName = "_newtmp_"
        End With
        'Step 2 : add new column to table with the temporary column name
        table.Columns.Add(newcolumn)

        'Step 3 : copy the values between columns
        For Each row As DataRow In table.Rows
            ' Each value is converted to newtype on assignment. One that cannot convert throws and
            ' leaves "_newtmp_" in the table; a Deleted row also makes this read throw.
            row(newcolumn.ColumnName) = row(columnname)
        Next

        'Step 4 : delete the old column
        table.Columns.Remove(oldcolumn)
        'Step 5 : rename the new column
        table.Columns(newcolumn.ColumnName).ColumnName = columnname


    End Sub
    ''' <summary>
    ''' sortstring is appended directly, so it needs its own leading space, e.g. " DESC". The
    ''' caller's variable is replaced by a new table that belongs to no DataSet, and other
    ''' references still see the old unsorted one.
    ''' </summary>
    Sub SortDataTable(ByRef dt As DataTable, sortcolumn As String, Optional sortstring As String = " ASC")

        If sortcolumn = "Address" Then
            'Questo trucchetto serve per sortare gli address esadecimali a quattro cifre in modo corretto
            For Each r As DataRow In dt.Rows
                If CStr(r(sortcolumn)) <> "" Then
                    ' Only values that differ from the normalized form are rewritten, so rows
                    ' already in that form keep their RowState. Changed rows become Modified and
                    ' keep the new text after sorting.
                    If CStr(r(sortcolumn)) <> "0x" & FixedSizeAddressHex(CULng(ValTollerante_BinEsaDecSeparatori(CStr(r(sortcolumn)))), 4) Then
                        r(sortcolumn) = "0x" & FixedSizeAddressHex(CULng(ValTollerante_BinEsaDecSeparatori(CStr(r(sortcolumn)))), 4)
                    End If
                End If
            Next
        End If

        'sort the table.
        DataTableSelect(dt, "", sortcolumn & sortstring)

    End Sub
    Public Sub DataTableSelect(ByRef SourceDataTable As DataTable, ByVal filterExpression As String, ByVal sort As String)
        'Versione alterata di Datatableselect che recupera il tipo giusto di tabella da 0 righe

        Dim dr() As DataRow

        ' VB treats a String compared with Nothing as "", so an empty sort also takes the unsorted
        ' branch.
        If sort <> Nothing Then
            dr = SourceDataTable.Select(filterExpression, sort)
        Else
            dr = SourceDataTable.Select(filterExpression)
        End If

        ' Clone keeps the schema even when no row matches. Copied rows are all in Added state, and
        ' Deleted rows are not selected.
        SourceDataTable = DataRowToDataTable(dr, SourceDataTable.Clone)
    End Sub

    Public Sub DataTableSelect(ByRef SourceDataTable As DataTable, ByVal filterExpression As String)

        DataTableSelect(SourceDataTable, filterExpression, Nothing)

    End Sub
    Function ShortenTables(ByVal sourceTable As DataTable, ByVal ignoreCase As Boolean) As Boolean
        ' returns true if something has been done, false otherwise
        Dim didSomething As Boolean = False
        Dim r As Integer
        Dim actual As String

        For r = 0 To sourceTable.Rows.Count - 1
            ' A DBNull ID makes CStr throw. The first occurrence of each ID is kept and later ones
            ' are blanked. With ignoreCase, "ab" and "AB" count as the same ID.
            actual = CStr(sourceTable.Rows(r)("ID"))
            For successiva As Integer = r + 1 To sourceTable.Rows.Count - 1
                If String.Compare(actual, CStr(sourceTable.Rows(successiva)("ID")), ignoreCase) = 0 Then
                    ' duplicated rows: change row values to "" and set didSomething to True
                    sourceTable.Rows(successiva)("ID") = ""
                    didSomething = True
                End If
            Next successiva

        Next

        'then, delete tagged rows.
        For r = sourceTable.Rows.Count - 1 To 0 Step -1
            ' Rows whose ID was already "" before the call are removed too. Two such rows also
            ' match each other above, making the result True.
            If CStr(sourceTable.Rows(r)("ID")) = "" Then
                ' RemoveAt drops the row outright, so nothing is left as Deleted. Iterating
                ' backwards keeps the remaining indexes valid.
                sourceTable.Rows.RemoveAt(r)
            End If
        Next

        ' This also commits changes made to the table before the call.
        If didSomething Then sourceTable.AcceptChanges()

        Return didSomething

    End Function


    Public Sub CopyTables(ByVal sourceTable As DataTable, ByVal targetTable As DataTable, Optional ByVal filter As String = "")
        'Copia solamente le righe della tabella, sulla base di un eventuale filtro - non concerne la struttura, che deve gia essere STESSA
        Dim row As DataRow
        Dim newrow As DataRow
        ' Rows.Clear removes rows outright rather than marking them Deleted. ItemArray copies by
        ' position, so both tables need the same column order and compatible types.
        targetTable.Rows.Clear()

        For Each row In sourceTable.Select(filter)
            newrow = targetTable.NewRow
            newrow.ItemArray = row.ItemArray
            targetTable.Rows.Add(newrow)
        Next
    End Sub

    Function DataRowToDataTable(ByVal arrDataRow() As DataRow, ByVal dtTarget As DataTable) As DataTable


        If arrDataRow.Length > 0 Then

            ' Only the first row's width is checked. On a mismatch the target is returned without
            ' rows and without an error.
            If arrDataRow(0).ItemArray.Length <> dtTarget.Columns.Count Then
                ' Make sure DataTable given to you by SourceDataTable.clone/Copy 
                ' If you made copy of data table than again populate data from Rows 
                ' Otherwise you will Observe mismatch in size of Row and Cell of Original Source Table (Column and Row size mismatch) 

                Return dtTarget
            End If
        End If

        'Codice originale
        For Each sourceRow As DataRow In arrDataRow
            Dim newrow As DataRow = dtTarget.NewRow
            newrow.ItemArray = sourceRow.ItemArray
            dtTarget.Rows.Add(newrow)
        Next

        Return dtTarget

    End Function

    Function ContenutoCriticoStringa(ByVal Riga As DataRow, ByVal NomeCampo As String) As String
        'restituisce il valore di default della colonna se il valore è un DBNULL
        If Riga.Table.Columns.Contains(NomeCampo) Then
            If IsDBNull(Riga(NomeCampo)) Then
                ' A column whose DefaultValue is still DBNull makes CStr throw here.
                ' VerificaFormaleCampiDelleTabelleDelDataset sets usable defaults for string,
                ' Boolean and numeric columns.
                Return CStr(Riga.Table.Columns(NomeCampo).DefaultValue)
            Else : Return CStr(Riga(NomeCampo))
            End If

        Else : Return ""
        End If
    End Function
    Function ContenutoCriticoBooleano(ByVal Riga As DataRow, ByVal NomeCampo As String) As Boolean
        'restituisce il valore di default della colonna se il valore è un DBNULL
        If Riga.Table.Columns.Contains(NomeCampo) Then
            If IsDBNull(Riga(NomeCampo)) Then
                Return CBool(Riga.Table.Columns(NomeCampo).DefaultValue)
            Else : Return CBool(Riga(NomeCampo))
            End If
        Else : Return Nothing
        End If
    End Function
    Function ContenutoCriticoIntero(ByVal Riga As DataRow, ByVal NomeCampo As String) As Integer
        'restituisce il valore di default della colonna se il valore è un DBNULL
        If Riga.Table.Columns.Contains(NomeCampo) Then
            If IsDBNull(Riga(NomeCampo)) Then
                Return CInt(Riga.Table.Columns(NomeCampo).DefaultValue)
            Else
                ' CInt rounds halves to even, so 2.5 gives 2 and 3.5 gives 4.
                Return CInt(Riga(NomeCampo))
            End If
        Else : Return 0
        End If
    End Function
    Function ContenutoCriticoDouble(ByVal Riga As DataRow, ByVal NomeCampo As String) As Double
        'restituisce il valore di default della colonna se il valore è un DBNULL
        If Riga.Table.Columns.Contains(NomeCampo) Then
            If IsDBNull(Riga(NomeCampo)) Then
                Return CDbl(Riga.Table.Columns(NomeCampo).DefaultValue)
            Else : Return CDbl(Riga(NomeCampo))
            End If

        Else : Return 0
        End If
    End Function
    Function SelectDistinct(ByVal SourceTable As DataTable, ByVal ParamArray FieldNames() As String) As DataTable
        'Facendo riferimento a un DataTable mediante un gruppo di nomi di colonne, restituisce un DataTable con valori distinti
        Dim lastValues() As Object
        Dim newTable As DataTable

        ' With no field names the source table itself is returned, not a copy.
        If FieldNames Is Nothing OrElse FieldNames.Length = 0 Then Return SourceTable

        ReDim lastValues(FieldNames.Length - 1)
        newTable = New DataTable

        For Each fieldName In FieldNames
            newTable.Columns.Add(fieldName, SourceTable.Columns(fieldName).DataType)
        Next

        Dim Dr As DataRow
        ' Sorting by the same fields puts equal combinations next to each other, which is what
        ' lets each row be compared only with the last kept one. Names are joined without
        ' brackets, so they must be valid as plain names in a sort expression.
        For Each Dr In SourceTable.Select("", String.Join(", ", FieldNames))
            If Not DataRowComparer(lastValues, Dr, FieldNames) Then
                newTable.Rows.Add(CopyDataRow(Dr, newTable.NewRow, FieldNames))
                SaveLastValues(lastValues, Dr, FieldNames)
            End If
        Next

        Return newTable
    End Function

    Private Function DataRowComparer(ByVal previousValues() As Object, ByVal currentRow As DataRow, ByVal FieldNames() As String) As Boolean
        Dim i As Integer
        Dim isEqual As Boolean = True

        For i = 0 To FieldNames.Length - 1
            ' Equality is Object.Equals, so strings that differ only in case give separate rows.
            ' Nothing in previousValues marks the first row, which is always kept.
            If (previousValues(i) Is Nothing) OrElse Not previousValues(i).Equals(currentRow(FieldNames(i))) Then
                isEqual = False
                Exit For
            End If
        Next

        Return isEqual
    End Function

    Private Function CopyDataRow(ByVal SourceRow As DataRow, ByVal TargetRow As DataRow, ByVal FieldNames() As String) As DataRow
        Dim fieldName As String
        For Each fieldName In FieldNames
            TargetRow(fieldName) = SourceRow(fieldName)
        Next fieldName

        Return TargetRow
    End Function

    Private Sub SaveLastValues(ByVal lastValues() As Object, ByVal currentRow As DataRow, ByVal fieldNames() As String)
        Dim i As Integer
        For i = 0 To fieldNames.Length - 1
            lastValues(i) = currentRow(fieldNames(i))
        Next i
    End Sub

#End Region

    Public Sub VerificaFormaleCampiDelleTabelleDelDataset(ByRef db As DataSet)
        For Each Tabella As DataTable In db.Tables
            For Each colonna As DataColumn In Tabella.Columns

                'imposto AllowDbNull
                If colonna.AllowDBNull = False Then colonna.AllowDBNull = True
                'imposto eventuale valore di default

                If IsDBNull(colonna.DefaultValue) Then

                    ' DateTime columns get no default, so their DBNull cells stay DBNull. Every
                    ' type other than String and Boolean gets 0.
                    If colonna.DataType.Equals(System.Type.GetType("System.String")) Then
                        colonna.DefaultValue = ""
                    ElseIf colonna.DataType.Equals(System.Type.GetType("System.Boolean")) Then
                        colonna.DefaultValue = False
                    ElseIf colonna.DataType.Equals(System.Type.GetType("System.DateTime")) Then
                    Else
                        colonna.DefaultValue = 0
                    End If

                End If



                If colonna.DataType.Equals(System.Type.GetType("System.String")) Then
                    ' -1 means no length limit.
                    If colonna.MaxLength >= 0 Then colonna.MaxLength = -1
                End If

            Next
            'gestisco dbnull per tutti gli elementi della tabella
            For Each RigaTabella As DataRow In Tabella.Rows
                For Each colonnaTabella As DataColumn In Tabella.Columns
                    ' Filling cells marks rows Modified, and a Deleted row makes this read throw.
                    If IsDBNull(RigaTabella(colonnaTabella)) Then
                        If colonnaTabella.DataType.Equals(System.Type.GetType("System.String")) Then
                            RigaTabella(colonnaTabella) = ""
                        ElseIf colonnaTabella.DataType.Equals(System.Type.GetType("System.Boolean")) Then
                            RigaTabella(colonnaTabella) = False
                        ElseIf colonnaTabella.DataType.Equals(System.Type.GetType("System.DateTime")) Then
                        Else
                            RigaTabella(colonnaTabella) = 0
                        End If

                    End If
                Next
            Next
        Next

    End Sub


    'L'aggiunta domati non ha contezza dell'esistenza del campo filler
    'Il campo filler deve essere rimosso prima di salvare e a valle del salvataggio deve essere re-inserito
    ' dopo il salvataggio
    Public Function GetIDPosInStringList(ByVal Tabella As DataTable, ByVal CampoFiltro As String, ByVal ContenutoCampoFiltro As String, ByVal CampoSort As String, ByVal IndiceCampoCorrente As Integer) As Integer
        'ATTENZIONE, INDICE BASE 0
        Dim PersonaggiSelezionati() As DataRow = Tabella.Select(CampoFiltro & "='" & Replace(ContenutoCampoFiltro, "'", "''") & "'", CampoSort)
        ' Quotes in the value are doubled, e.g. O'Neil becomes 'O''Neil', but CampoFiltro is used
        ' as is. A DBNull in CampoSort makes CInt throw. The result is -1 when nothing matches.
        Dim ctr As Integer
        For ctr = 0 To PersonaggiSelezionati.Length - 1
            If CInt(PersonaggiSelezionati(ctr)(CampoSort)) = IndiceCampoCorrente Then
                Return ctr
            End If
        Next
        Return -1


    End Function
    Public Function GetIDPosInList(ByVal Tabella As DataTable, ByVal CampoSort As String, ByVal IndiceCampoCorrente As Integer) As Integer
        'ATTENZIONE, INDICE BASE 0
        Dim PersonaggiSelezionati() As DataRow = Tabella.Select("", CampoSort)
        Dim ctr As Integer
        For ctr = 0 To PersonaggiSelezionati.Length - 1
            If CInt(PersonaggiSelezionati(ctr)(CampoSort)) = IndiceCampoCorrente Then
                Return ctr
            End If
        Next
        Return -1

    End Function
    Public Sub AddFillertoDataset(ByRef tmpdataset As DataSet)
        'aggiunge un campo filler all'interno del dataset
        For Each t As DataTable In tmpdataset.Tables
            AddFillerToTable(t)
        Next
    End Sub

    Public Sub AddFillerToTable(ByRef tabella As DataTable)
        'aggiunge un campo filler
        If tabella.Columns.Contains("_ELVENO_SF_FILLER_") = False Then
            Dim NuovaColonna As New DataColumn
            With NuovaColonna
                .ColumnName = "_ELVENO_SF_FILLER_"
                .DataType = GetType(Boolean)
                .DefaultValue = False
            End With
            tabella.Columns.Add(NuovaColonna)
            ' AcceptChanges commits every pending change in the table, not only the new column, so
            ' earlier row states are lost.
            tabella.AcceptChanges()
        End If
    End Sub


    Public Sub CleanUpDataset(ByRef tmpdataset As DataSet)
        For Each t As DataTable In tmpdataset.Tables
            CleanUpDatatable(t, True)
        Next
    End Sub
    Public Sub CleanUpDatatable(ByRef Tabella As DataTable, ByVal RemoveField As Boolean)

        'procedura che elimina il campo del filler da una tabella in definitiva. Verifica che la tabella abbia il campo _ELVENO_SF_FILLER_, procede con la cancellazione delle righe e a rimuovere il campo
        Dim marcatimozioneseguita As Boolean
        If Tabella.Columns.Contains("_ELVENO_SF_FILLER_") Then
            ' Delete on an Added row removes it from Rows at once, which breaks the For Each
            ' enumeration, so the scan restarts after every single deletion.
            Do ' This loop is to avoid errors If any deleted row has been changed 
                marcatimozioneseguita = False
                For Each riga As DataRow In Tabella.Rows
                    ' Reading a deleted row's values throws, so such rows are skipped. A DBNull
                    ' marker makes CBool throw.
                    If riga.RowState <> DataRowState.Deleted AndAlso CBool(riga("_ELVENO_SF_FILLER_")) Then
                        riga.Delete()
                        marcatimozioneseguita = True
                        Exit For
                    End If
                Next
            Loop Until marcatimozioneseguita = False
            If RemoveField Then Tabella.Columns.Remove("_ELVENO_SF_FILLER_")
            ' Any failure of AcceptChanges is swallowed, so pending changes can stay uncommitted
            ' without notice.
            Try : Tabella.AcceptChanges() : Catch : End Try
        End If
    End Sub

    Sub EliminaCampoMapped(ByVal db As DataSet, ByVal NomeTabella As String)
        'Elimina il campo mapped per un singolo oggetto
        If db.Tables.Contains(NomeTabella) AndAlso db.Tables(NomeTabella).Columns.Contains("Mapped") Then
            db.Tables(NomeTabella).Columns.Remove("Mapped")
        End If
    End Sub

    Public Sub CopiaDataRow(ByVal SRow As DataRow, ByRef TRow As DataRow)
        ' Copia una DataRow su un'altra DataRow
        'Attenzione! Non serve che le tabelle d'origine e di destinazione abbiano la stessa struttura. Vengono copiate solo le intestazioni
        'che coincidono. Quindi Q_Lib può usare lo stesso codice per copiare in PERSONAGGIFUNZIONI.
        For Each colonna As DataColumn In SRow.Table.Columns
            ' Columns are matched by name and missing ones are skipped. A value that cannot
            ' convert to the target column type throws.
            If TRow.Table.Columns.Contains(colonna.ColumnName) Then
                TRow(colonna.ColumnName) = SRow(colonna.ColumnName)
            End If
        Next
    End Sub

    Public Function BoolFieldIfExists(ByVal riga As DataRow, ByVal fieldname As String, ByVal defaultvalue As Boolean) As Boolean
        If riga.Table.Columns.Contains(fieldname) Then
            ' The default applies only to a missing column; a DBNull value makes CBool throw.
            Return CBool(riga.Item(fieldname))
        Else
            Return defaultvalue
        End If
    End Function
    Public Function BoolFieldIfExists(ByVal riga As DataRowView, ByVal fieldname As String, ByVal defaultvalue As Boolean) As Boolean
        If riga.Row.Table.Columns.Contains(fieldname) Then
            Return CBool(riga.Item(fieldname))
        Else
            Return defaultvalue
        End If
    End Function



    Public Sub CollegaTabellaAGriglia_conOrdinamento(ByVal tab As DataTable, ByVal gri As DataGridView, ByVal coli As List(Of String))

        Dim bsLoc As New BindingSource
        Dim it As Integer
        Dim DW As DataView
        DW = tab.DefaultView
        Dim sortstring = ""
        For Each colonna In coli
            If tab.Columns.Contains(colonna) Then
                If sortstring <> "" Then sortstring = sortstring & ", " ' Virgola da aggiungere ma non sulla prima iterazione
                sortstring = sortstring & colonna & " " & "ASC"
            End If
        Next
        DW.Sort = sortstring

        bsLoc.DataSource = DW
        gri.Columns.Clear()
        gri.DataSource = bsLoc
        For it = 1 To gri.Columns.Count
            gri.Columns(it - 1).HeaderText = tab.Columns(it - 1).Caption
        Next

        If sortstring <> "" Then
            ' In questo caso il sort è stato impostato nella grafica. Quindi  porto il sort nella tabella, pulisco la griglia, copio
            ' La tabella nella griglia e poi pulisco il sort della tabella.
            CopiaDaGraficaADataTable(tab, gri)
            tab.DefaultView.Sort = ""
            For it = 1 To gri.Columns.Count
                gri.Columns(it - 1).HeaderText = tab.Columns(it - 1).Caption
            Next
        End If
    End Sub

    Public Sub CollegaViewAGriglia_conOrdinamento(ByVal tabView As DataView, ByVal gri As DataGridView, ByVal coli As List(Of String))

        Dim bsLoc As New BindingSource
        Dim it As Integer
        Dim DW As DataView
        DW = tabView
        Dim sortstring = ""
        For Each colonna In coli
            If tabView.Table.Columns.Contains(colonna) Then
                If sortstring <> "" Then sortstring = sortstring & ", " ' Virgola da aggiungere ma non sulla prima iterazione
                sortstring = sortstring & colonna & " " & "ASC"
            End If
        Next
        ' The caller's view itself is sorted, so the order stays on it after the call.
        DW.Sort = sortstring

        bsLoc.DataSource = DW
        gri.Columns.Clear()
        gri.DataSource = bsLoc
        For it = 1 To gri.Columns.Count
            gri.Columns(it - 1).HeaderText = tabView.Table.Columns(it - 1).Caption
        Next
    End Sub


    Public Sub CollegaTabellaAGriglia_Semplificato(ByVal tab As DataTable, ByVal gri As DataGridView, Optional ByVal filtro As String = "", Optional ByVal visibleColumnNames As List(Of String) = Nothing)
        Dim bsLoc As New BindingSource
        Dim it As Integer
        Dim DW As DataView

        ' An empty filtro leaves any earlier RowFilter in place. A filter set here stays on
        ' DefaultView for every other user of it.
        If filtro <> "" Then tab.DefaultView.RowFilter = filtro
        DW = tab.DefaultView

        bsLoc.DataSource = DW
        gri.DataSource = bsLoc
        For it = 1 To gri.Columns.Count
            gri.Columns(it - 1).HeaderText = tab.Columns(it - 1).Caption
            If visibleColumnNames IsNot Nothing Then
                If Not visibleColumnNames.Contains(gri.Columns(it - 1).Name) Then
                    ' Columns are only hidden here, never shown again, so one hidden by an earlier
                    ' call stays hidden.
                    gri.Columns(it - 1).Visible = False
                End If
            End If
        Next
    End Sub
    Public Sub CollegaCOPIADITabellaAGriglia_Semplificato_RowFilter(ByVal Truetab As DataTable, ByVal gri As DataGridView, ByVal Rowfilter As String, Sortingstring As String)
        'Collega una volta tanto una DataView collegato a una tabella contenuta in un dataset che rappresenta un raggruppamento di tabelle già poste in collegamento

        'in questo caso collega delle COPIE delle tabelle alla griglia in modo che seppure sia riordinato il dataview, non si garbugli la tabella sorgente
        Dim tab As DataTable = Truetab.Copy
        ' Copy already filled tab, and CopyTables refills it with current rows only, all Added.
        ' Filtering or sorting its view never touches Truetab.
        CopyTables(Truetab, tab)


        Dim bsLoc As New BindingSource
        Dim it As Integer
        Dim DW As DataView
        DW = tab.DefaultView

        DW.RowFilter = Rowfilter
        If Sortingstring <> "" Then DW.Sort = Sortingstring

        bsLoc.DataSource = DW
        gri.DataSource = bsLoc

        For it = 1 To gri.Columns.Count
            gri.Columns(it - 1).HeaderText = tab.Columns(it - 1).Caption
        Next
    End Sub
    Public Sub CollegaTabellaALista(ByVal tab As DataTable, ByVal lista As ListBox, ByVal Campo As String, Optional ByVal Condizione As String = "")

        Dim ctr As Integer
        Dim nr As DataRow()
        Dim tiz As Integer


        If Condizione = "" Then
            lista.DataSource = tab
            lista.DisplayMember = Campo
        Else
            ' DataSource is cleared before Items.Clear because Items cannot be changed while the
            ' list is bound. This branch adds values once, so later table changes do not reach the
            ' list.
            lista.DisplayMember = ""
            lista.DataSource = Nothing
            lista.Items.Clear()
            nr = tab.Select(Condizione)
            tiz = nr.Length - 1
            For ctr = 0 To tiz
                lista.Items.Add(nr(ctr)(Campo))
            Next
        End If

    End Sub



    Public Sub CopiaDaGraficaADataTable(ByVal Tabella As DataTable, ByVal Griglia As DataGridView)
        'Richiede che la griglia in questione sia già stata collegata

        Griglia.Visible = False
        Dim numriga As Integer
        Dim numcol As Integer
        Dim righetot As Integer
        Dim coltot As Integer
        ' The values are staged in a copy because the grid is bound to this table's sorted view.
        ' Writing straight into Tabella would re-sort the view and move grid rows while they are
        ' still being read.
        Dim Appo = Tabella.Copy
        righetot = Appo.Rows.Count
        coltot = Appo.Columns.Count
        ' Grid row i is paired with table row i by position, so the grid must show every table row
        ' with its cells in table column order. An extra new-row line in the grid is never
        ' reached.
        For numriga = 1 To righetot
            Dim nr = Tabella.Rows(numriga - 1)
            For numcol = 1 To coltot
                Appo.Rows(numriga - 1)(numcol - 1) = Griglia.Rows(numriga - 1).Cells(numcol - 1).Value
            Next

        Next
        For numriga = 1 To righetot
            For numcol = 1 To coltot
                Tabella.Rows(numriga - 1)(numcol - 1) = Appo.Rows(numriga - 1)(numcol - 1)
            Next

        Next
        Griglia.Visible = True
    End Sub


End Module
