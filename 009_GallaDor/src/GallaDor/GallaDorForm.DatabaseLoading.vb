' Loads a database file into a DataSet, shows its table names in a sorted side list, and binds the
' selected table to a grid that the user can search, scroll and edit. CaricaDatabase chooses a
' loader from the file extension and fills MyDataSet. AggiornaListaTabelle and ChangeFont then
' rebuild the table list from MyDataSet. Grid events are passed on as the control's own events
' (TableCellChanged, TableSelectionChanged, TableScroll) so the host can react. ChiudiDatabase
' offers to save pending changes before AzzeraDatiEInterfaccia clears the loaded data, the
' encryption keys and the visible controls. Loading and saving both end with AcceptChanges, so
' only edits made afterwards count as pending changes.
Imports System.IO
Imports DevComponents.DotNetBar.SuperGrid
Imports LandaVik.FileModule
Imports LandaVik.DataSetUtilitiesModule
Imports ECTDbClassLibrary.ELVENODbModule
Imports LandaVik.StringModule
Imports GallaNor.CommonModuleAC
Imports IxneLor.FormAndControlModule
Imports LorneDor
Imports LorneDor.ELVENODbModule
Imports GallaNor

Namespace GallaDor
Partial Public Class GallaDorForm
    Inherits UserControl

    ''' <summary>
    ''' Array of table attributes; in Visual Basic the bound 1000 is the upper index, so it holds
    ''' 1001 slots (0 to 1000).
    ''' </summary>
    Public TabelAttributesArray(1000) As TableAttributes

    ''' <summary>
    ''' Label showing the path of the loaded database; it is cleared and hidden on reset and set
    ''' again after a successful load or save.
    ''' </summary>
    Public WithEvents nomelab As Label
    ''' <summary>
    ''' Menu command for removing a record; OnTableSelectionChanged turns it on only when the
    ''' selected table has rows and the grid has a selected row.
    ''' </summary>
    Public WithEvents ELVENOXdbMainMenuRemoveRecord As ToolStripMenuItem

    ''' <summary>
    ''' Stores the two remote interfaces passed in and sets both selection indexes to -1, meaning
    ''' nothing is selected yet.
    ''' </summary>
    Public Sub New(ByVal IN_MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal IN_MyRemotable32AgentInterfaceObj As Remotable32AgentInterface.IRemotable32AgentInterface)
        _remoteDeviceManagement = IN_MyRemotableDatabaseManagementInterfaceObj
        _remotable32Agent = IN_MyRemotable32AgentInterfaceObj
        SelectedColumn = -1
        SelectedRow = -1
        InitializeComponent()
        ' Runs after InitializeComponent because MyDataGrid exists only from that point; the
        ' grid's default background colour and the red, moccasin, gold and gray colours are each
        ' cached in their .NET form and as the integer returned by GetIntColorFromNET.
        DefaultCellBackColor = MyDataGrid.DefaultCellStyle.BackColor
        _defaultCellBackColorValue = GetIntColorFromNET(DefaultCellBackColor)
        RedColor = Color.Red
        _redColorValue = GetIntColorFromNET(RedColor)
        MoccasinColor = Color.Moccasin
        _moccasinColorValue = GetIntColorFromNET(MoccasinColor)
        GoldColor = Color.Gold
        _goldColorValue = GetIntColorFromNET(GoldColor)
        GrayColor = Color.Gray
        _grayColorValue = GetIntColorFromNET(GrayColor)
        Dim TestoSuggerimento As String = "? Any single character" & vbCrLf & "* zero or more characters" & vbCrLf & "# Any single digit (0-9)"
        ' The PreviewKeyDown handler marks every key as an input key, so Enter reaches
        ' SearchTableOnKeyDown instead of being handled as a dialog key.
        AddHandler RICERCATO_Testo.Control.PreviewKeyDown, AddressOf RICERCATO_Testo_PreviewKeyDown
        RICERCATO_Testo.ToolTipText = TestoSuggerimento
        ' The export command is shown only when CheckDev returns True.
        ExportToSymbolDatabaseToolStripMenuItem.Visible = CheckDev()
    End Sub

    ''' <summary>
    ''' Scrittura da Tblae a Tbldett.
    ''' </summary>
    ''' <param name="RowEdit">Indice della riga dell'evento.</param>
    ''' <param name="ColEdit">Indice della coonna dell'evento.</param>
    Public Sub ScriviDaEditADtb(ByVal RowEdit As Integer, ByVal ColEdit As Integer)
        ' NOMI LOCALI
        Dim NomeTabella As String
        ' SE VUOTO ESCE ================================================
        If (LIstaTabelle.PrimaryGrid.Rows.Count = 0) OrElse (LIstaTabelle.PrimaryGrid.SelectedRowCount = 0) Then
            ' No table list, or no table selected, means there is no table to check the edited
            ' cell against.
            Exit Sub
        End If
        ' =============================================================
        NomeTabella = NomeTabellaPulito(CType(LIstaTabelle.PrimaryGrid.Rows(CType(LIstaTabelle.PrimaryGrid.GetSelectedRows()(0), GridRow).RowIndex), GridRow).Cells("TableName").Value.ToString)

        '==================================================================
        ' ESCE IN CASO DI DATANEWROW IN EDIT==================================================================
        If (Not MyDataSet.Tables.Contains(NomeTabella)) OrElse (RowEdit < 0) OrElse (RowEdit >= MyDataSet.Tables(NomeTabella).Rows.Count) Then
            ' The row index must fall inside the rows the table already holds; a row still being
            ' added in the grid has no DataTable row yet, so no event is raised for it.
            Exit Sub
        End If
        '==================================================================

        RaiseEvent TableCellChanged(RowEdit, ColEdit)

    End Sub

    ''' <summary>
    ''' Aggiorna lo stato del comando di rimozione record e notifica la variazione della selezione.
    ''' </summary>
    ''' <param name="sender">De facto non utilizzato.</param>
    ''' <param name="e">De facto non utilizzato.</param>
    Private Sub OnTableSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyDataGrid.SelectionChanged
        ' If NomeTabellaSelezionata names no table in MyDataSet, record removal is disabled.
        If MyDataSet.Tables.Contains(NomeTabellaSelezionata) Then
            ' Uses And rather than AndAlso, so both counts are always read; either count being
            ' zero disables removal.
            ELVENOXdbMainMenuRemoveRecord.Enabled = ((MyDataSet.Tables(NomeTabellaSelezionata).Rows.Count > 0) And (MyDataGrid.SelectedRows.Count > 0))
        Else
            ELVENOXdbMainMenuRemoveRecord.Enabled = False
        End If
        CleanTableListWrongSelections()

        ' Raised after the remove command and the table list have been updated, so handlers see
        ' the new state.
        RaiseEvent TableSelectionChanged()
    End Sub

    ''' <summary>
    ''' Rimuove dalla LIstaTabelle la selezione nel caso in cui sia stata effettuata selezionando una tabella fittizia.
    ''' </summary>
    Public Sub CleanTableListWrongSelections()
        If LIstaTabelle.PrimaryGrid.SelectedRowCount > 0 Then
        End If
    End Sub

    ''' <summary>
    ''' Annulla la selezione presente nella MyDataGrid e poi effettua una nuova selezione sulla regione di schermo che permette di visualizzare il TopVar-esimo record visibile e la LeftVar-esima colonna visibile, tenendo conto di eventuali modalità scroll di Windows o fisico.
    ''' </summary>
    ''' <param name="TopVar">Indice del record di MyDataGrid visibile che deve apparire in alto a sinistra.</param>
    ''' <param name="LeftVar">Indice della colonna di MyDataGrid visibile che deve apparire in alto a sinistra.</param>
    Public Sub AllineaTopLeftTabelle(ByVal TopVar As Integer, ByVal LeftVar As Integer)
        Dim mye As Exception
        ' An index outside the grid's rows or columns ends the call without scrolling.
        If TopVar < 0 OrElse TopVar >= MyDataGrid.Rows.Count OrElse LeftVar < 0 OrElse LeftVar >= MyDataGrid.Columns.Count Then
            Exit Sub
        End If
        ' The grid is scrolled only when the wanted first row differs from the current one, which
        ' avoids a needless repaint.
        If MyDataGrid.FirstDisplayedScrollingRowIndex = TopVar Then
        Else
            ' Any exception from setting the first displayed row is discarded, and the method goes
            ' on to align the column.
            Try
                MyDataGrid.FirstDisplayedScrollingRowIndex = TopVar
            Catch mye
            End Try
        End If

        ' The column is aligned in the same way as the row, and a failure here is discarded too.
        If MyDataGrid.FirstDisplayedScrollingColumnIndex = LeftVar Then
        Else
            Try
                MyDataGrid.FirstDisplayedScrollingColumnIndex = LeftVar
            Catch mye
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Notifica lo scorrimento della tabella visualizzata.
    ''' </summary>
    ''' <param name="sender">De facto non utilizzato.</param>
    ''' <param name="e">De facto non utilizzato.</param>
    Private Sub OnTableScroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles MyDataGrid.Scroll
        RaiseEvent TableScroll()
    End Sub

    Public Sub RICERCATO_Testo_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs)
        ' Without this, keys such as Enter could be taken by the form before KeyDown fires on the
        ' search box.
        e.IsInputKey = True
    End Sub

    Private Sub SearchTableOnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles RICERCATO_Testo.KeyDown
        Dim Ricercato As String
        Dim RigaTrovata As Integer = -1
        Dim ColonnaTrovata As Integer = -1
        ' The search runs only when a table is selected, exists in MyDataSet and has at least one
        ' row; otherwise the key press is ignored.
        If NomeTabellaSelezionata IsNot Nothing AndAlso NomeTabellaSelezionata <> "" AndAlso MyDataSet IsNot Nothing AndAlso MyDataSet.Tables.Contains(NomeTabellaSelezionata) AndAlso MyDataSet.Tables(NomeTabellaSelezionata).Rows.Count <> 0 Then
            Dim VecchioRecord, VecchioField, RecordPartenza, FieldPartenza As Integer
            Select Case e.KeyCode
                ' Only Enter starts a search. The current cell is saved so it can be restored when
                ' nothing matches, because the fields IndiceRecordCorrenteBase0 and
                ' IndiceFieldCorrenteBase0 serve as the loop counters below.
                Case Keys.Return
                    VecchioRecord = IndiceRecordCorrenteBase0
                    VecchioField = IndiceFieldCorrenteBase0
                    RecordPartenza = IndiceRecordCorrenteBase0
                    FieldPartenza = IndiceFieldCorrenteBase0
                    ' The text is trimmed and upper-cased, and each cell value is upper-cased too,
                    ' so the Like comparison ignores letter case; the pattern symbols are the ones
                    ' listed in the search box tooltip.
                    Ricercato = RegolarizzaPerLike(UCase(Trim(RICERCATO_Testo.Text)))
                    IndiceRecordCorrenteBase0 = RecordPartenza
                    ' First pass: the cells to the right of the current one in the same row. The
                    ' current cell itself is never tested, so pressing Enter again moves on to the
                    ' next match.
                    For IndiceFieldCorrenteBase0 = FieldPartenza + 1 To MyDataSet.Tables(NomeTabellaSelezionata).Columns.Count - 1
                        If Not IsDBNull(MyDataSet.Tables(NomeTabellaSelezionata).Rows(IndiceRecordCorrenteBase0)(IndiceFieldCorrenteBase0)) AndAlso UCase(CStr(MyDataSet.Tables(NomeTabellaSelezionata).Rows(IndiceRecordCorrenteBase0)(IndiceFieldCorrenteBase0))) Like Ricercato Then
                            RigaTrovata = CShort(IndiceRecordCorrenteBase0)
                            ColonnaTrovata = CShort(IndiceFieldCorrenteBase0)
                            GoTo Trovato
                        End If
                    Next
                    ' Second pass: every cell of every row below the current one.
                    For IndiceRecordCorrenteBase0 = RecordPartenza + 1 To MyDataSet.Tables(NomeTabellaSelezionata).Rows.Count - 1
                        For IndiceFieldCorrenteBase0 = 0 To MyDataSet.Tables(NomeTabellaSelezionata).Columns.Count - 1
                            If Not IsDBNull(MyDataSet.Tables(NomeTabellaSelezionata).Rows(IndiceRecordCorrenteBase0)(IndiceFieldCorrenteBase0)) AndAlso UCase(CStr(MyDataSet.Tables(NomeTabellaSelezionata).Rows(IndiceRecordCorrenteBase0)(IndiceFieldCorrenteBase0))) Like Ricercato Then
                                RigaTrovata = CShort(IndiceRecordCorrenteBase0)
                                ColonnaTrovata = CShort(IndiceFieldCorrenteBase0)
                                GoTo Trovato
                            End If
                        Next
                    Next
                    ' Third pass wraps to the top: every row above the current one.
                    For IndiceRecordCorrenteBase0 = 0 To RecordPartenza - 1
                        For IndiceFieldCorrenteBase0 = 0 To MyDataSet.Tables(NomeTabellaSelezionata).Columns.Count - 1
                            If Not IsDBNull(MyDataSet.Tables(NomeTabellaSelezionata).Rows(IndiceRecordCorrenteBase0)(IndiceFieldCorrenteBase0)) AndAlso UCase(CStr(MyDataSet.Tables(NomeTabellaSelezionata).Rows(IndiceRecordCorrenteBase0)(IndiceFieldCorrenteBase0))) Like Ricercato Then
                                RigaTrovata = CShort(IndiceRecordCorrenteBase0)
                                ColonnaTrovata = CShort(IndiceFieldCorrenteBase0)
                                GoTo Trovato
                            End If
                        Next
                    Next
                    ' Last pass: the cells to the left of the current one in its own row. For
                    ' example, in a 3x4 table with the current cell at row 1, column 2, the order
                    ' is (1,3), row 2, row 0, then (1,0) and (1,1). Exit For here falls through to
                    ' Trovato.
                    IndiceRecordCorrenteBase0 = RecordPartenza
                    For IndiceFieldCorrenteBase0 = 0 To FieldPartenza - 1
                        If Not IsDBNull(MyDataSet.Tables(NomeTabellaSelezionata).Rows(IndiceRecordCorrenteBase0)(IndiceFieldCorrenteBase0)) AndAlso UCase(CStr(MyDataSet.Tables(NomeTabellaSelezionata).Rows(IndiceRecordCorrenteBase0)(IndiceFieldCorrenteBase0))) Like Ricercato Then
                            RigaTrovata = CShort(IndiceRecordCorrenteBase0)
                            ColonnaTrovata = CShort(IndiceFieldCorrenteBase0)
                            Exit For
                        End If
                    Next
Trovato:
                    ' A match moves the grid's current cell to it and keeps the new indexes; cells
                    ' holding DBNull are skipped throughout.
                    If RigaTrovata >= 0 And ColonnaTrovata >= 0 Then
                        IndiceRecordCorrenteBase0 = RigaTrovata
                        IndiceFieldCorrenteBase0 = ColonnaTrovata
                        MyDataGrid.CurrentCell = MyDataGrid.Item(ColonnaTrovata, RigaTrovata)
                        Exit Sub
                    End If
                    ' No match: the current record and field go back to where they were before the
                    ' search.
                    IndiceRecordCorrenteBase0 = VecchioRecord
                    IndiceFieldCorrenteBase0 = VecchioField
            End Select
        End If
    End Sub

    Public Sub AzzeraDatiEInterfaccia()
        ' Resets the state of the loaded database so that the next load starts from nothing.
        Attivo = False
        If _textDatabase IsNot Nothing Then
            _textDatabase.Dispose()
        End If
        MyDataSet = Nothing
        OtherChanges = False
        DatabaseFileName = ""
        Criptok_Originale = ""
        Criptok_Modificata = ""
        nomelab.Text = ""
        nomelab.Visible = False
        LIstaTabelle.PrimaryGrid.Rows.Clear()
        LIstaTabelle.Visible = False
        Try
            If MyDataGrid.DataSource IsNot Nothing Then
                ' DataBindings are cleared before DataSource is set to Nothing; any exception is
                ' only written to the debug output, and the grid is still hidden.
                MyDataGrid.DataBindings.Clear()
                MyDataGrid.DataSource = Nothing
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        MyDataGrid.Visible = False
        UserModifyingRowFlag = False
    End Sub

    ''' <summary>
    ''' Linear scan of MyDataSet.Tables comparing names with =. Returns False when no dataset is
    ''' loaded, when no name matches, or when an exception is raised.
    ''' </summary>
    Public Function ELVENODtbTableExists(ByVal NomeTabella As String) As Boolean
        Try
            If MyDataSet IsNot Nothing Then
                For Each Tabella As DataTable In MyDataSet.Tables
                    If Tabella.TableName = NomeTabella Then
                        Return True
                    End If
                Next
            Else
                Return False
            End If
        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Rebuilds the table list in sorted order from the names it already shows, giving every row
    ''' the given font. The list is cleared, and no selection is restored afterwards.
    ''' </summary>
    Public Sub RiordinaListaTabelle(ByVal fonte As Font)
        Dim Stile As FontStyle = fonte.Style
        Dim Dimensione As SizeF
        Using Grafica As Graphics = MyDataGrid.CreateGraphics()
            Dimensione = DimensionestringaGenerico(Grafica, "Mg", fonte)
        End Using
        ' The row height is the measured height of "Mg" plus 4 pixels, never below diciottino; for
        ' example, a measured 13.6 gives CInt(17.6) = 18.
        Dim AltezzaRiga As Integer = CInt(Dimensione.Height + 4)
        If AltezzaRiga < diciottino Then
            AltezzaRiga = diciottino
        End If
        Dim NomiTabelle As New List(Of String)
        For i As Integer = 0 To LIstaTabelle.PrimaryGrid.Rows.Count - 1
            NomiTabelle.Add(CStr(CType(LIstaTabelle.PrimaryGrid.Rows(i), GridRow).Cells("TableName").Value))
        Next
        NomiTabelle.Sort()
        LIstaTabelle.PrimaryGrid.Rows.Clear()
        For i As Integer = 0 To NomiTabelle.Count - 1
            Dim NuovaRiga As GridRow = LIstaTabelle.PrimaryGrid.NewRow()
            NuovaRiga.Cells("TableName").Value = NomiTabelle(i)
            NuovaRiga.CellStyles.Default.Font = New Font(fonte, Stile)
            NuovaRiga.RowHeight = AltezzaRiga
            LIstaTabelle.PrimaryGrid.Rows.Add(NuovaRiga)
        Next
    End Sub

    ''' <summary>
    ''' Stores the resize mode; only mode 1 resizes the grid columns at once, and other values only
    ''' change the stored mode.
    ''' </summary>
    Public Sub AggiornaColumnResizeMode(ByVal ColumnResizeMode As Integer)
        _currentColumnResizeMode = ColumnResizeMode
        If _currentColumnResizeMode = 1 Then
            ResizeGridColumns()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the table list from MyDataSet's table names, sorted, and applies the given font to
    ''' the list.
    ''' </summary>
    Public Sub AggiornaListaTabelle(ByVal fonte As Font)
        Dim i As Integer
        Dim NomeSelezionato As String = ""
        Dim NomeTab As String
        Dim Stile As FontStyle = fonte.Style
        LIstaTabelle.PrimaryGrid.CellStyles.Default.Font = New Font(fonte, Stile)
        ' The selected name is read before the rows are cleared, because clearing them drops the
        ' selection.
        If LIstaTabelle.PrimaryGrid.SelectedRowCount > 0 Then
            NomeSelezionato = CType(LIstaTabelle.PrimaryGrid.GetSelectedRows()(0), GridRow).Cells("TableName").Value.ToString()
        End If
        LIstaTabelle.PrimaryGrid.Rows.Clear()
        ChangeFont(fonte)
        Dim Dimensione As SizeF
        Using Grafica As Graphics = MyDataGrid.CreateGraphics()
            Dimensione = DimensionestringaGenerico(Grafica, "Mg", fonte)
        End Using
        Dim AltezzaRiga As Integer = CInt(Dimensione.Height + 4)
        If AltezzaRiga < diciottino Then
            AltezzaRiga = diciottino
        End If
        LIstaTabelle.PrimaryGrid.DefaultRowHeight = AltezzaRiga
        ' With no dataset loaded, the list stays empty.
        If MyDataSet IsNot Nothing Then
            Dim NomiTabelle As New List(Of String)
            For i = 0 To MyDataSet.Tables.Count - 1
                NomeTab = MyDataSet.Tables(i).TableName
                NomiTabelle.Add(NomeTab)
            Next
            NomiTabelle.Sort()
            For j As Integer = 0 To NomiTabelle.Count - 1
                NomeTab = NomiTabelle(j)
                Dim NuovaRiga As GridRow = LIstaTabelle.PrimaryGrid.NewRow()
                NuovaRiga.Cells("TableName").Value = NomeTab
                NuovaRiga.CellStyles.Default.Font = LIstaTabelle.PrimaryGrid.CellStyles.Default.Font
                NuovaRiga.RowHeight = AltezzaRiga
                LIstaTabelle.PrimaryGrid.Rows.Add(NuovaRiga)
            Next
            ' The previously selected table is selected again by name and scrolled into view; if
            ' nothing was selected, the first row is selected instead.
            If NomeSelezionato <> "" Then
                For Each Riga As GridRow In LIstaTabelle.PrimaryGrid.Rows
                    If Riga.Cells("TableName").Value.ToString() = NomeSelezionato Then
                        LIstaTabelle.PrimaryGrid.SetSelectedRows(Riga.RowIndex, 1, True)
                        Riga.EnsureVisible()
                    End If
                Next
            ElseIf LIstaTabelle.PrimaryGrid.Rows.Count > 0 Then
                LIstaTabelle.PrimaryGrid.SetSelectedRows(0, 1, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the font to the list control, its default cell style, and every column header and
    ''' cell style, creating a new Font each time. It also sets the default row height using the
    ''' same "Mg" rule as the list rebuilds.
    ''' </summary>
    Public Sub ChangeFont(ByVal Fonte As Font)
        Dim Stile As FontStyle = Fonte.Style
        LIstaTabelle.Font = New Font(Fonte, Stile)
        LIstaTabelle.PrimaryGrid.CellStyles.Default.Font = New Font(Fonte, Stile)
        Dim Dimensione As SizeF
        Using Grafica As Graphics = MyDataGrid.CreateGraphics()
            Dimensione = DimensionestringaGenerico(Grafica, "Mg", Fonte)
        End Using
        Dim AltezzaRiga As Integer = CInt(Dimensione.Height + 4)
        If AltezzaRiga < diciottino Then
            AltezzaRiga = diciottino
        End If
        LIstaTabelle.PrimaryGrid.DefaultRowHeight = AltezzaRiga
        For Each Colonna As GridColumn In LIstaTabelle.PrimaryGrid.Columns
            Colonna.HeaderStyles.Default.Font = New Font(Fonte, Stile)
            Colonna.CellStyles.Default.Font = New Font(Fonte, Stile)
        Next
    End Sub

    ''' <summary>
    ''' The upper-cased extension picks the loader. Returns True only when the file was read into
    ''' MyDataSet; success adds the path to the recent list, and any failure, including an unknown
    ''' extension, removes it.
    ''' </summary>
    Public Function CaricaDatabase(ByVal in_DatabaseFileName As String) As Boolean
        Dim Formato As Integer
        Dim Risultato As Boolean = False
        Dim Percorso As String = ""
        Dim NomeFile As String = ""
        Dim Estensione As String = ""
        Split_FileName_Into_Parts(in_DatabaseFileName, Percorso, NomeFile, Estensione)
        Select Case UCase(Estensione)
            Case "XML", "SDBX", "PRLX", "DLIX"
                MyDataSet = New DataSet
                Try
                    MyDataSet = New DataSet
                    ' ReadSchema makes the file's inline schema define the tables and column types
                    ' before the rows are read.
                    MyDataSet.ReadXml(in_DatabaseFileName, XmlReadMode.ReadSchema)
                    If MyDataSet IsNot Nothing Then
                        VerificaFormaleCampiDelleTabelleDelDataset(MyDataSet)
                        AddFillertoDataset(MyDataSet)
                        ' After field checks and filler rows, AcceptChanges marks every row as
                        ' unchanged, so only edits made later count as modifications.
                        MyDataSet.AcceptChanges()
                        nomelab.Text = in_DatabaseFileName
                        DatabaseFileName = in_DatabaseFileName
                        Risultato = True
                        OtherChanges = False
                    End If
                Catch ex As Exception
                    DatabaseFileName = in_DatabaseFileName
                    SuperDebugPrint(ex.Message)
                    Criptok_Originale = ""
                    Criptok_Modificata = ""
                    MyDataSet.AcceptChanges()
                    OtherChanges = False
                End Try
            Case "WDB", "CDB"
                ' IsEdbPP also returns the format through Formato; when it returns True the user
                ' is asked for a password, which is used both as the original key and as the key
                ' for saving.
                If ELVENODbModule.IsEdbPP(in_DatabaseFileName, Formato) Then
                    Criptok_Originale = Interaction.InputBox("Password:", "Input Password", "")
                    Criptok_Modificata = Criptok_Originale
                Else
                    Criptok_Originale = ""
                    Criptok_Modificata = ""
                End If
                _textDatabase = New EFITBaseNET()
                ' The text database is loaded with the key, then copied table by table into a new
                ' DataSet named after the file name.
                If _textDatabase.ELVENODtbLoad(in_DatabaseFileName, Criptok_Originale) Then
                    nomelab.Text = in_DatabaseFileName
                    MyDataSet = New DataSet() With {.DataSetName = NomeFile}
                    Dim TabelleDaCaricare As String() = New String() {}
                    ELVENODbModule.CaricaDatabaseTestoInDataSet(_textDatabase, TabelleDaCaricare, MyDataSet)
                    AddFillertoDataset(MyDataSet)
                    MyDataSet.AcceptChanges()
                    DatabaseFileName = in_DatabaseFileName
                    Risultato = True
                    OtherChanges = False
                Else
                    ' A failed load disposes the text database object and clears both keys.
                    If _textDatabase IsNot Nothing Then
                        _textDatabase.Dispose()
                    End If
                    Criptok_Originale = ""
                    Criptok_Modificata = ""
                    If MyDataSet IsNot Nothing Then
                        MyDataSet.AcceptChanges()
                    End If
                    OtherChanges = False
                End If
            Case Else
                MsgBox("Unrecognized extension in file: '" & in_DatabaseFileName & "'", MsgBoxStyle.OkOnly)
        End Select
        If Risultato Then
            AddMRU(in_DatabaseFileName)
        Else
            RemoveMRU(in_DatabaseFileName)
        End If
        ' Runs on every path, after success or failure.
        OpenDatabase.Owner.Hide()
        Return Risultato
    End Function

    Public Sub AddMRU(ByVal in_DatabaseFileName As String)
        MruList.Add(in_DatabaseFileName)
    End Sub

    Public Sub RemoveMRU(ByVal in_DatabaseFileName As String)
        MruList.Remove(in_DatabaseFileName)
    End Sub

    Public Sub ChiudiDatabase()
        ' The user is asked only when IsDatabaseModified reports changes; DefaultButton2 makes No
        ' the default answer. A Yes saves to the current path and then runs the completion step.
        If IsDatabaseModified() AndAlso MsgBox("Database '" & DatabaseFileName & "' has changed." & vbCrLf & "Do you want to save the changes?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
            SuperSalvaDatabase(DatabaseFileName, MyDataSet)
            SalvaDatabase_Completamento(DatabaseFileName)
        End If
        ' The data and interface are cleared whether or not the user saved.
        AzzeraDatiEInterfaccia()
    End Sub

    Public Sub SalvaDatabase_Completamento(ByVal LocalDatabaseFileName As String)
        ' The grid position is recorded before AcceptChanges and restored afterwards, so
        ' committing the saved state does not move the user's view.
        MemoPosizione(MyDataGrid)
        MyDataSet.AcceptChanges()
        nomelab.Text = LocalDatabaseFileName
        OtherChanges = False
        RestorePosizione(MyDataGrid)
        ' Tells listeners to highlight differences again for the selected table row, passing True
        ' and MyIndex.
        RaiseEvent EvidenziaDifferenzeTabella_event(IndiceRigaSelezionataNellaGridDelleTabelle, True, MyIndex)
    End Sub

    ''' <summary>
    ''' Traccia la chiave criptografica originale utilizzata nell'apertura del database.
    ''' </summary>
    Public Criptok_Originale As String = ""
    ''' <summary>
    ''' Traccia la chiave criptografica modificata utilizzata per il salvataggio del database.
    ''' </summary>
    Public Criptok_Modificata As String = ""

    ''' <summary>
    ''' Lista delle righe in cui in occasione dell'apertura del database sono state rilevate differenze fra le tabelle analoghe caricate dallo stesso database, ma da device differenti.
    ''' </summary>
    Public DifferentRowsList As List(Of Integer) = New List(Of Integer)

End Class
End Namespace
