' Implements a selection dialog: one grid lists candidate objects from My_List, and a second grid
' shows the fields of the current object from My_FieldList, with an editable Inheritable flag per
' field. The caller fills the public My_ fields and calls CaricaCampi and CaricaValoriEreditari
' before the form loads, because Load calls RefreshCampi, which reads both bindings. After Load
' sets formcaricato, each change of the current row in the object grid calls RefreshCampi, which
' copies that row's values into the field grid's Content cells. OK stores the selected rows
' through GetRecord, while ESC or Cancel clears My_Record, My_RecordsCount and My_SourceName, so
' the caller reads the result from those fields after the form closes.
Imports LandaVik
Imports GallaNor
Imports IxneLor
Imports DeviceEditorControlRegistry
Imports Microsoft.Win32

Namespace IxdeLio
Public Class FrmListaOggettiDaEreditare
#Region "Common Var"
    ''' <summary>
    ''' Load sets this to True and the first VisibleChanged with Visible true clears it, so the
    ''' saved position and size are restored only once per form instance.
    ''' </summary>
    Dim primaVisualizzazione As Boolean = False
#End Region
#Region "Appoggio Dati Lista "
    ''' <summary>
    ''' Each row pairs a DataTable column name (index 0) with the header text to show (index 1), for
    ''' example {"FactoryName", "Name"}, and grid columns are matched to rows by name.
    ''' </summary>
    Public My_ColumnNamesToShowInTheVariableList(,) As String 'contiene i nomi dei campi del datatable solo quelli che voglio visualizzare
    'contiene il nome del campo su cui fare il sort
    Public My_ColumnNameToSort As String ' va messo "" se non voglio il sort
    'contiene tutta la lista di appoggio
    Public My_List As DataTable 'contiene tutta la lista
    'contiene il filtro eventuale da propettare all'uscita
    Public My_VariableListRowfilter As String ' va messo "" se non voglio rowfilter
    'contiene il record scelto
    Public My_Record() As DataRow
    ''' <summary>
    ''' GetRecord sets this to the number of selected rows, and the cancel path resets it to 0.
    ''' </summary>
    Public My_RecordsCount As Integer
#End Region
#Region "Appoggio Dati campi"
    ''' <summary>
    ''' Uses the same name/header layout as the list array, but CaricaCampi appends an unbound
    ''' column for any name here that the binding did not produce.
    ''' </summary>
    Public My_FieldColumnNamesToShow(,) As String 'contiene i nomi dei campi del datatable solo quelli che voglio visualizzare
    'contiene il nome del campo su cui fare il sort
    Public My_FieldColumnNameToSort As String ' va messo "" se non voglio il sort
    'contiene tutta la lista di appoggio
    Public My_FieldList As DataTable ' contiene tutta la lista
#End Region
    ''' <summary>
    ''' Works both ways: if it is not empty at Load, it is used as the first search pattern; after
    ''' OK it holds the FactoryName of the first selected record, and after cancel it is "".
    ''' </summary>
    Public My_SourceName As String = "" 'contiene il nome del campo o FactoryName
#Region "visual basic form vars"
    ''' <summary>
    ''' Created in CaricaValoriEreditari, and its Current row is the record whose values
    ''' RefreshCampi writes into the field grid.
    ''' </summary>
    Private bindingSourceLista As BindingSource
    Private bindingSourceCampi As BindingSource
#End Region
#Region "Data set e data Adapters"
    ''' <summary>
    ''' CaricaCampi sets this to False and Load sets it to True only after the first RefreshCampi,
    ''' so selection events fired while the grids are being bound do not trigger a refresh.
    ''' </summary>
    Public formcaricato As Boolean
#End Region
    Private Sub FrmListaOggettiDaEreditare_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Integer = e.KeyCode
        ' Integer division by 65536 drops the low 16 bits of KeyData and keeps the modifier flags,
        ' so Shift gives 1, Control gives 2 and Alt gives 4.
        Dim Shift As Integer = CInt(e.KeyData) \ 65536
        Select Case KeyCode
            Case 27 'ESC
                Uscita_frmListaOggettiDaEreditare()
        End Select
    End Sub
    ''' <summary>
    ''' Binds the field grid to the DefaultView of My_FieldList; that view belongs to the table
    ''' itself, so clearing its RowFilter here also affects any other user of the same DefaultView.
    ''' </summary>
    Public Sub CaricaCampi()
        formcaricato = False
        bindingSourceCampi = New BindingSource()
        Dim vista As DataView = My_FieldList.DefaultView
        vista.RowFilter = ""
        bindingSourceCampi.DataSource = vista
        ListaCampiDataGrid.DataSource = bindingSourceCampi



        ' An empty array is redimensioned to one row of two empty entries, and the next line puts
        ' the first grid column's name into it, so at least one column stays visible.
        If My_FieldColumnNamesToShow.Length = 0 Then ReDim My_FieldColumnNamesToShow(0, 1)
        If My_FieldColumnNamesToShow(0, 0) = "" Then My_FieldColumnNamesToShow(0, 0) = ListaCampiDataGrid.Columns.Item(0).Name
        Dim Riga, actColumn, Colonna As Integer
        ' Every bound column is hidden first and shown again only if its name appears in column 0
        ' of the array; UBound with no dimension argument walks the rows of that array.
        For Riga = 0 To ListaCampiDataGrid.Columns.Count - 1
            ListaCampiDataGrid.Columns.Item(Riga).Visible = False
            For Colonna = 0 To UBound(My_FieldColumnNamesToShow)
                If My_FieldColumnNamesToShow(Colonna, 0) = ListaCampiDataGrid.Columns.Item(Riga).Name Then 'prendo solo le colonne che vogliono
                    ListaCampiDataGrid.Columns.Item(Riga).HeaderText = My_FieldColumnNamesToShow(Colonna, 1)
                    ListaCampiDataGrid.Columns.Item(Riga).Visible = True
                End If
            Next
        Next
        ' Second pass: each configured name with no matching grid column is added as a new unbound
        ' column, so the grid can hold columns that My_FieldList does not contain.
        For actColumn = 0 To UBound(My_FieldColumnNamesToShow)
            Dim found As Boolean = False
            For Colonna = 0 To ListaCampiDataGrid.Columns.Count - 1
                If My_FieldColumnNamesToShow(actColumn, 0) = ListaCampiDataGrid.Columns.Item(Colonna).Name Then
                    found = True
                    Exit For
                End If
            Next
            If found = False Then
                ListaCampiDataGrid.Columns.Add(My_FieldColumnNamesToShow(actColumn, 0), My_FieldColumnNamesToShow(actColumn, 1))
                ListaCampiDataGrid.Columns.Item(ListaCampiDataGrid.Columns.Count - 1).Visible = True
            End If
        Next
        ' Sorting is always ascending; an empty name skips sorting.
        If My_FieldColumnNameToSort <> "" Then ListaCampiDataGrid.Sort(ListaCampiDataGrid.Columns.Item(My_FieldColumnNameToSort), ComponentModel.ListSortDirection.Ascending)
        ' Every column except the last, including hidden ones, sizes to its content, and the last
        ' column fills the remaining width.
        For Colonna = 0 To ListaCampiDataGrid.Columns.Count - 2
            ListaCampiDataGrid.Columns.Item(Colonna).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next
        ListaCampiDataGrid.Columns.Item(ListaCampiDataGrid.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ' All columns except Inheritable are read-only, so the user can only change the
        ' inheritance flags.
        For Colonna = 0 To ListaCampiDataGrid.Columns.Count - 1
            If ListaCampiDataGrid.Columns.Item(Colonna).Name <> "Inheritable" Then
                ListaCampiDataGrid.Columns.Item(Colonna).ReadOnly = True
            End If
        Next
    End Sub
    ''' <summary>
    ''' Binds the object grid to My_List's DefaultView with My_VariableListRowfilter applied (an
    ''' empty string shows every row); unlike CaricaCampi, it adds no columns for names that are not
    ''' found.
    ''' </summary>
    Public Sub CaricaValoriEreditari()
        bindingSourceLista = New BindingSource()
        Dim vista As DataView = My_List.DefaultView
        vista.RowFilter = My_VariableListRowfilter
        bindingSourceLista.DataSource = vista

        ListaIDVariabiliDataGrid.DataSource = bindingSourceLista
        If My_ColumnNamesToShowInTheVariableList.Length = 0 Then ReDim My_ColumnNamesToShowInTheVariableList(0, 1)
        If My_ColumnNamesToShowInTheVariableList(0, 0) = "" Then My_ColumnNamesToShowInTheVariableList(0, 0) = ListaIDVariabiliDataGrid.Columns.Item(0).Name
        Dim Riga, Colonna As Integer
        For Riga = 0 To ListaIDVariabiliDataGrid.Columns.Count - 1
            ListaIDVariabiliDataGrid.Columns.Item(Riga).Visible = False
            For Colonna = 0 To UBound(My_ColumnNamesToShowInTheVariableList)
                If My_ColumnNamesToShowInTheVariableList(Colonna, 0) = ListaIDVariabiliDataGrid.Columns.Item(Riga).Name Then 'prendo solo le colonne che vogliono
                    ListaIDVariabiliDataGrid.Columns.Item(Riga).HeaderText = My_ColumnNamesToShowInTheVariableList(Colonna, 1)
                    ListaIDVariabiliDataGrid.Columns.Item(Riga).Visible = True
                End If
            Next
        Next
        If My_ColumnNameToSort <> "" Then ListaIDVariabiliDataGrid.Sort(ListaIDVariabiliDataGrid.Columns.Item(My_ColumnNameToSort), ComponentModel.ListSortDirection.Ascending)
        For Riga = 0 To ListaIDVariabiliDataGrid.Columns.Count - 1
            If ListaIDVariabiliDataGrid.Columns.Item(Riga).Visible Then
                ListaIDVariabiliDataGrid.Columns.Item(Riga).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            End If
        Next
        ' Scans from the right, so the fill width goes to the rightmost visible column and not to
        ' a hidden one.
        For Riga = ListaIDVariabiliDataGrid.Columns.Count - 1 To 0 Step -1
            If ListaIDVariabiliDataGrid.Columns.Item(Riga).Visible Then
                ListaIDVariabiliDataGrid.Columns.Item(Riga).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                Exit For
            End If
        Next
        ' Clears any earlier result; KeyPreview lets the form's key handlers see ESC before the
        ' focused control does.
        My_Record = Nothing
        Me.KeyPreview = True
    End Sub
    Private Sub FrmListaOggettiDaEreditare_KeyPress(sender As Object, KeyAscii As KeyPressEventArgs) Handles Me.KeyPress
        '***************************************************************************
        'controlla il tasto premuto
        Dim codiceTasto As Integer = ASCUnicode(KeyAscii.KeyChar)
        ' Code 27 is ESC and closes through the cancel path; after that the character is written
        ' back, and a code of 0 marks the key as handled so it goes no further.
        Select Case codiceTasto
            Case 27 'ESC
                Uscita_frmListaOggettiDaEreditare()
        End Select
        '***************************************************************************
        KeyAscii.KeyChar = ChrUNICODE(codiceTasto)
        If codiceTasto = 0 Then KeyAscii.Handled = True
    End Sub
    ''' <summary>
    ''' Cancel path: clears all three outputs before closing, so the caller sees no selection.
    ''' </summary>
    Public Sub Uscita_frmListaOggettiDaEreditare()
        My_SourceName = ""
        My_Record = Nothing
        My_RecordsCount = 0
        Me.Close()
    End Sub
    ''' <summary>
    ''' Any exception from GetRecord is only logged and the form still closes, so the outputs keep
    ''' whatever GetRecord had set before the failure.
    ''' </summary>
    Private Sub Comando_Ok_Click(sender As Object, e As EventArgs) Handles Comando_Ok.Click
        Try
            GetRecord()
        Catch ex As Exception
            GallaNor.CommonModuleAC.SuperDebugPrintError(ex.Message)
        End Try
        Me.Close()
    End Sub
    Private Sub Comando_annulla_Click(sender As Object, e As EventArgs) Handles Comando_annulla.Click
        Call Uscita_frmListaOggettiDaEreditare()
    End Sub
    Public Sub GetRecord()
        ' carica l'array dei record selezionati 
        My_SourceName = ""
        ' With no rows selected this is ReDim(-1), which in VB gives an empty array, not an error.
        ReDim My_Record(ListaIDVariabiliDataGrid.SelectedRows.Count - 1)
        Dim ix As Integer = -1
        For Each riga As DataGridViewRow In ListaIDVariabiliDataGrid.SelectedRows
            ' Each selected grid row is bound to a DataRowView, and the underlying DataRow from
            ' My_List is what gets stored.
            Dim ox As DataRowView = CType(riga.DataBoundItem, DataRowView)
            ix += 1
            My_Record(ix) = ox.Row
        Next

        My_RecordsCount = ListaIDVariabiliDataGrid.SelectedRows.Count
        If My_RecordsCount > 0 Then
            ' Requires a FactoryName column in the bound table; only the first stored record
            ' supplies the name.
            My_SourceName = CStr(My_Record(0).Item("FactoryName"))
        End If
    End Sub
    Private Sub ListaIDVariabiliDataGrid_SelectionChanged(sender As Object, e As EventArgs) Handles ListaIDVariabiliDataGrid.SelectionChanged
        If formcaricato Then
            RefreshCampi()
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the field grid's display: it hides the Name column, applies fixed rules to certain
    ''' field rows, filters the per-language rows, and then copies the current object's values into
    ''' the Content cells.
    ''' </summary>
    Public Sub RefreshCampi()
        ListaCampiDataGrid.Columns.Item("Name").Visible = False
        Dim riga, idx As Integer
        '******************************************************
        ' inibisce l'edit del contenuto dei controlli collegati in binding
        '******************************************************
        Dim wBindingContext As CurrencyManager = CType(Me.BindingContext(ListaCampiDataGrid.DataSource), CurrencyManager)
        wBindingContext.SuspendBinding()
        '******************************************************

        For riga = 0 To ListaCampiDataGrid.Rows.Count - 1
            ' TabAdr and Validated rows are passed to RendoInvisibileRigaBindata, locked and
            ' forced to not inheritable, while the four rows below are forced to inheritable;
            ' because this runs on every refresh, user edits to these flags do not last.
            If CStr(ListaCampiDataGrid.Rows(riga).Cells.Item("Name").Value) = "TabAdr" Then
                Call RendoInvisibileRigaBindata(ListaCampiDataGrid, riga)
                ListaCampiDataGrid.Rows(riga).ReadOnly = True
                ListaCampiDataGrid.Rows(riga).Cells.Item("Inheritable").Value = False
            End If
            If CStr(ListaCampiDataGrid.Rows(riga).Cells.Item("Name").Value) = "Validated" Then
                Call RendoInvisibileRigaBindata(ListaCampiDataGrid, riga)
                ListaCampiDataGrid.Rows(riga).ReadOnly = True
                ListaCampiDataGrid.Rows(riga).Cells.Item("Inheritable").Value = False
            End If
            If CStr(ListaCampiDataGrid.Rows(riga).Cells.Item("Name").Value) = "LoggerNBytes" Then
                Call RendoInvisibileRigaBindata(ListaCampiDataGrid, riga)
                ListaCampiDataGrid.Rows(riga).ReadOnly = True
                ListaCampiDataGrid.Rows(riga).Cells.Item("Inheritable").Value = True
            End If
            If CStr(ListaCampiDataGrid.Rows(riga).Cells.Item("Name").Value) = "LoggerMaxPer" Then
                Call RendoInvisibileRigaBindata(ListaCampiDataGrid, riga)
                ListaCampiDataGrid.Rows(riga).ReadOnly = True
                ListaCampiDataGrid.Rows(riga).Cells.Item("Inheritable").Value = True
            End If
            If CStr(ListaCampiDataGrid.Rows(riga).Cells.Item("Name").Value) = "CorrectionType" Then
                Call RendoInvisibileRigaBindata(ListaCampiDataGrid, riga)
                ListaCampiDataGrid.Rows(riga).ReadOnly = True
                ListaCampiDataGrid.Rows(riga).Cells.Item("Inheritable").Value = True
            End If
            If CStr(ListaCampiDataGrid.Rows(riga).Cells.Item("Name").Value) = "CalibrationTypeID" Then
                Call RendoInvisibileRigaBindata(ListaCampiDataGrid, riga)
                ListaCampiDataGrid.Rows(riga).ReadOnly = True
                ListaCampiDataGrid.Rows(riga).Cells.Item("Inheritable").Value = True
            End If
            Dim varName As String
            varName = "VarNameL"
            ' Language rows are named VarNameL0, VarNameL1 and so on up to UBound(LanguageNames);
            ' for example, with three languages this checks VarNameL0 to VarNameL2.
            For idx = 0 To UBound(Generico.SharedVars.LanguageNames)
                If CStr(ListaCampiDataGrid.Rows(riga).Cells.Item("Name").Value) = varName & idx.ToString.Trim Then
                    ' When translations are collapsed, only the selected language's row stays
                    ' visible; otherwise colons are removed from its TranslatedName, so "Nome:"
                    ' becomes "Nome".
                    If idx <> Generico.SharedVars.extern_Selected_Language And Generico.SharedVars.extern_TraslationsAreCollapsed = True Then
                        ListaCampiDataGrid.Rows(riga).Visible = False
                    Else
                        ListaCampiDataGrid.Rows(riga).Cells.Item("TranslatedName").Value = CStr(Me.ListaCampiDataGrid.Rows.Item(riga).Cells.Item("TranslatedName").Value).Replace(":", "")
                    End If
                End If
            Next
            ' Applies the same visibility and colon rule to the description rows DescL0, DescL1
            ' and so on.
            varName = "DescL"
            For idx = 0 To UBound(Generico.SharedVars.LanguageNames)
                If CStr(ListaCampiDataGrid.Rows(riga).Cells.Item("Name").Value) = varName & idx.ToString.Trim Then
                    If idx <> Generico.SharedVars.extern_Selected_Language And Generico.SharedVars.extern_TraslationsAreCollapsed = True Then
                        ListaCampiDataGrid.Rows(riga).Visible = False
                    Else
                        ListaCampiDataGrid.Rows(riga).Cells.Item("TranslatedName").Value = CStr(Me.ListaCampiDataGrid.Rows.Item(riga).Cells.Item("TranslatedName").Value).Replace(":", "")
                    End If
                End If
            Next
        Next
        ' Current is Nothing when the filtered list is empty, and then the Content cells keep
        ' their previous values.
        If bindingSourceLista.Current IsNot Nothing Then
            Dim bnf As DataRow = CType(bindingSourceLista.Current, DataRowView).Row
            For riga = 0 To ListaCampiDataGrid.Rows.Count - 1
                If CStr(ListaCampiDataGrid.Rows(riga).Cells.Item("Name").Value) = "UseMaxSize" Then
                    ' UseMaxSize is shown only when the object table has an IsArray column and the
                    ' current row's IsArray is true; otherwise it is hidden.
                    ListaCampiDataGrid.Rows(riga).Visible = CType(If(bnf.Table.Columns.Contains("IsArray"), If(CBool(bnf("IsArray")) = True, True, False), False), Boolean)
                    Exit For
                End If
            Next
            ' For each column of the current object's table, the field row whose Name matches gets
            ' the value in Content; the inner loop stops at the first match.
            For Each colonna As DataColumn In bnf.Table.Columns
                For Each riga2 As DataGridViewRow In ListaCampiDataGrid.Rows
                    If CStr(riga2.Cells.Item("Name").Value) = colonna.ColumnName Then
                        Select Case colonna.ColumnName
                            ' A SubType number is converted to a description only for the
                            ' CalibrationValues table; for any other table the cell is blanked.
                            Case "SubType"
                                Dim gg = CType(Me.ListaIDVariabiliDataGrid.DataSource, BindingSource)
                                Dim ydf As DataView = CType(gg.DataSource, DataView)
                                Dim ID As String
                                ID = ydf.Table.TableName
                                Dim numeroSubTipo As Integer
                                Select Case ID
                                    Case "CalibrationValues"
                                        numeroSubTipo = CInt(bnf.Item("SubType"))
                                        riga2.Cells.Item("Content").Value = DeviceEditorControlRegistry.ControlRegistry.GetValues().GetDescrizioneSubTipoDaNumeroSubTipo(numeroSubTipo)
                                    Case Else
                                        riga2.Cells.Item("Content").Value = ""
                                End Select
                            Case "Type"
                                Dim gg = CType(Me.ListaIDVariabiliDataGrid.DataSource, BindingSource)
                                Dim ydf As DataView = CType(gg.DataSource, DataView)
                                Dim ID As String
                                ID = ydf.Table.TableName
                                Dim bhfverb As Integer
                                Dim bnfverbH As Integer
                                Dim bnfverbL As Integer
                                Dim descrizione As String
                                Dim bnfverb2 As String
                                Select Case ID
                                    Case "Channels"
                                        ' The low byte selects the LISTDTYPE menu text and the
                                        ' high byte selects the LISTCONV text; for example, Type
                                        ' 770 gives 770 And 255 = 2 and 770 \ 256 = 3, so the keys
                                        ' are LISTDTYPE2 and LISTCONV3. Str adds a leading sign
                                        ' space, which Trim removes.
                                        bhfverb = CInt(bnf.Item("Type"))
                                        bnfverbL = bhfverb And 255
                                        bnfverbH = (bhfverb \ 256) And 255
                                        descrizione = ""
                                        bnfverb2 = GallaNor.EvneZa.GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "LISTDTYPE" & Trim(Str(bnfverbL)), "", Nothing, False)
                                        If bnfverb2 <> "" Then descrizione &= bnfverb2
                                        bnfverb2 = GallaNor.EvneZa.GetMenuItem(Generico.SharedVars.ApplicationMenu, "frmDeviceEditor", Generico.SharedVars.Extern_LinguaSel, "LISTCONV" & Trim(Str(bnfverbH)), "", Nothing, False)
                                        ' If only the second lookup returns text, the result
                                        ' starts with " - ".
                                        If bnfverb2 <> "" Then descrizione = descrizione & " - " & bnfverb2
                                        riga2.Cells.Item("Content").Value = descrizione
                                    Case Else
                                        Dim bnfverb4 As Integer = CInt(bnf.Item("Type"))
                                        ' The number is padded to two digits, so 5 becomes "05",
                                        ' and matched in the first BackupData table among rows
                                        ' whose Type is CalibrationObjectType; the text comes from
                                        ' the column named by the selected language.
                                        Dim oRis = DeviceEditorControlRegistry.ControlRegistry.BackupData.Tables(0).Select("(Type='CalibrationObjectType') AND (ID='" & Trim(Str(bnfverb4)).PadLeft(2, "0"c) & "')")
                                        ' With no match the cell is not written, so it keeps the
                                        ' value from the previous refresh.
                                        If oRis.Length > 0 Then
                                            riga2.Cells.Item("Content").Value = oRis(0).Item(Generico.SharedVars.Extern_LinguaSel)
                                        End If
                                End Select
                            Case Else
                                ' All other columns are copied as raw values.
                                riga2.Cells.Item("Content").Value = bnf.Item(colonna)
                        End Select
                        Exit For
                    End If
                Next
            Next
        End If

    End Sub
    ''' <summary>
    ''' RefreshCampi runs before formcaricato becomes True, so the first fill happens once and here;
    ''' the optional search for My_SourceName then uppercases, trims and escapes the name so it can
    ''' be used as a Like pattern.
    ''' </summary>
    Private Sub FrmListaOggettiDaEreditare_Load(sender As Object, e As EventArgs) Handles Me.Load
        primaVisualizzazione = True
        AddHandler RICERCATO.Control.PreviewKeyDown, AddressOf DeviceCalibration.CalibrationImporter.AllowInputKeyOnPreview
        RICERCATO.ToolTipText = DeviceCalibration.CalibrationImporter.LanguageCode
        DeviceCalibration.CalibrationImporter.ApplyTabOrderScheme(Me)

        RefreshCampi()
        formcaricato = True
        If My_SourceName <> "" Then
            RicercaSecca_Eredita(DeviceCalibration.CalibrationImporter.EscapeLikePattern(UCase(Trim(My_SourceName))))
        End If
        Me.MainTimer.Enabled = True
        ' SystemEvents is a static event source, which is why FormClosed removes this handler.
        AddHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf SystemEvents_PowerModeChanged

    End Sub
    Private Sub SystemEvents_PowerModeChanged(sender As Object, e As Microsoft.Win32.PowerModeChangedEventArgs)
        If e.Mode = Microsoft.Win32.PowerModes.Resume Then
            ' Stop followed by Start restarts the timer interval after the machine resumes from
            ' sleep.
            Me.MainTimer.Stop()
            Me.MainTimer.Start()
        End If
    End Sub
    Private Sub RICERCATO_KeyDown(sender As Object, e As KeyEventArgs) Handles RICERCATO.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter 'Invio
                ' Both the typed text and the searched cells are uppercased, so the Like match
                ' ignores case.
                RicercaSecca_Eredita(DeviceCalibration.CalibrationImporter.EscapeLikePattern(UCase(Trim(RICERCATO.Text))))
        End Select
    End Sub
    ''' <summary>
    ''' Performs a wrap-around search from the row after the current one, against FactoryName if
    ''' that column exists, otherwise ID; with 5 rows and current row 2 it checks rows 3, 4, 0, 1
    ''' and then 2. The current row matches only if no other row does.
    ''' </summary>
    Public Sub RicercaSecca_Eredita(Testo As String)
        If ListaIDVariabiliDataGrid.Rows.Count = 0 Then Exit Sub
        Dim iniz As Integer
        If ListaIDVariabiliDataGrid.CurrentCell IsNot Nothing Then
            iniz = ListaIDVariabiliDataGrid.CurrentCell.RowIndex
        Else
            iniz = 0
        End If
        Dim rif As String
        If ListaIDVariabiliDataGrid.Columns.Contains("FactoryName") Then
            rif = "FactoryName"
        Else
            rif = "ID"
        End If
        Dim RIGA As Integer, RigaTrovata As Integer = -1
        For RIGA = iniz + 1 To ListaIDVariabiliDataGrid.Rows.Count - 1
            If UCase(CStr(ListaIDVariabiliDataGrid.Rows(RIGA).Cells.Item(rif).Value)) Like (Testo) Then
                'poi lë visualizo
                RigaTrovata = RIGA
                ' Jumps over the second loop once a match is found after the current row.
                GoTo vai21
            End If
        Next
        For RIGA = 0 To iniz
            If UCase(CStr(ListaIDVariabiliDataGrid.Rows(RIGA).Cells.Item(rif).Value)) Like (Testo) Then
                'poi lë visualizo
                RigaTrovata = RIGA
                Exit For
            End If
        Next
vai21:
        ' If nothing matches, the selection is left unchanged.
        If RigaTrovata < 0 Then
            'ERRORE TESTO NON TROVATO
        Else
            ' Moving the current cell also raises SelectionChanged, and RefreshCampi is then
            ' called directly as well.
            ListaIDVariabiliDataGrid.CurrentCell = Me.ListaIDVariabiliDataGrid.Rows(RigaTrovata).Cells.Item(ListaIDVariabiliDataGrid.FirstDisplayedScrollingColumnIndex)
            RefreshCampi()
        End If
    End Sub
    ''' <summary>
    ''' Makes the clicked cell current and selected, so a click on a checkbox's content also moves
    ''' the grid's focus to that cell.
    ''' </summary>
    Private Sub ListaCampiDataGrid_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles ListaCampiDataGrid.CellContentClick
        ListaCampiDataGrid.CurrentCell = ListaCampiDataGrid.Rows(e.RowIndex).Cells(e.ColumnIndex)
        ListaCampiDataGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).Selected = True
    End Sub
    Private Sub ListaCampiDataGrid_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles ListaCampiDataGrid.CellEnter

    End Sub
    Private Sub ListaCampiDataGrid_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles ListaCampiDataGrid.CurrentCellDirtyStateChanged
        ' Commits each change at once, so toggling an Inheritable checkbox writes through
        ' immediately instead of when the user leaves the cell.
        ListaCampiDataGrid.CommitEdit(DataGridViewDataErrorContexts.Commit)
    End Sub
    Private Sub ListaCampiDataGrid_SelectionChanged(sender As Object, e As EventArgs) Handles ListaCampiDataGrid.SelectionChanged
    End Sub
    Private Sub MainTimer_Tick(sender As Object, e As EventArgs) Handles MainTimer.Tick
        ' Polls a shared close-request flag on each tick and closes the form when the flag is set.
        If WindowMessaging.WindowMessageStateModule._closeRequested Then
            Me.Close()
        End If
    End Sub
    Private Sub FrmListaOggettiDaEreditare_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = e.Cancel
        Dim UnloadMode As CloseReason = e.CloseReason
        ' Writes back the same Cancel value, so closing is never cancelled here.
        e.Cancel = Cancel
    End Sub
    ''' <summary>
    ''' Stops the timer, removes the static power-mode handler, disposes both binding sources and
    ''' then the form itself.
    ''' </summary>
    Private Sub FrmListaOggettiDaEreditare_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Me.MainTimer.Stop()
        RemoveHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf SystemEvents_PowerModeChanged
        bindingSourceLista.Dispose()
        bindingSourceCampi.Dispose()
        Me.Dispose()
    End Sub
    Private Sub ListaCampiDataGrid_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles ListaCampiDataGrid.DataBindingComplete

    End Sub
    Private Sub FrmListaOggettiDaEreditare_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            If primaVisualizzazione Then
                primaVisualizzazione = False
                ' Restores the saved position and size, then takes the window state from
                ' Generico.SharedVars.CurrentForm.
                Call Generico.ReloadFormPositionSizeState(Me)
                Me.WindowState = Generico.SharedVars.CurrentForm.WindowState
            End If
        End If
    End Sub
End Class
End Namespace
