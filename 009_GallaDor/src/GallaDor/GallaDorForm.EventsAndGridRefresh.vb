' Part of the GallaDor user control that ties a table list to a data grid for a database held in a
' DataSet. InitializeFormState prepares DPI-scaled sizes, the recent-files menu and an empty
' DataSet, and OpenDatabaseFile loads a file. Picking a row in the table list makes
' RefreshSelectedTableGrid bind that table to MyDataGrid, keeping the column order when the same
' table is shown again. Cell colors are cached in ColoriLoc so that SetEqualColor only restyles
' cells whose color actually changes. After the user sorts, the grid's visible order is written
' back into the DataTable and the color cache is reset.
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Math
Imports ECTDbClassLibrary.JalvaNo
Imports System.Data
Imports RemoteDeviceManagementInterface.IRemoteDeviceManagement
Imports System.ComponentModel

Namespace GallaDor
Partial Public Class GallaDorForm
    Inherits UserControl

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses in this class can attach to the grid, the menu
    ''' item and the table list.
    ''' </summary>
    Public WithEvents MyDataGrid As DataGridView
    Public WithEvents OpenDatabase As ToolStripMenuItem
    Public WithEvents LIstaTabelle As DevComponents.DotNetBar.SuperGrid.SuperGridControl

    Public Event DatabaseClosed As DatabaseClosedEventHandler
    Public Event AddMRU_Event As AddMRU_EventEventHandler
    Public Event RemoveMRU_Event As RemoveMRU_EventEventHandler
    Public Event EvidenziaDifferenzeTabella_event As EvidenziaDifferenzeTabella_eventEventHandler
    Public Event OperazioniDiCaricamento_event As OperazioniDiCaricamento_eventEventHandler
    Public Event MostraTabelleDiverseInLista_event As MostraTabelleDiverseInLista_eventEventHandler
    Public Event ClonePOP_event As ClonePOP_eventEventHandler
    Public Event CloneSelectedAreaPOP_event As CloneSelectedAreaPOP_eventEventHandler


    ''' <summary>
    ''' Combines unsaved DataSet edits with the OtherChanges flag; if MyDataSet cannot be queried,
    ''' for example before it exists, only the flag decides.
    ''' </summary>
    Function DtbHasChanged() As Boolean
        Dim Ritorno As Boolean = False
        Try
            ' Or evaluates both sides, so OtherChanges is always read even when the DataSet
            ' already reports changes.
            Ritorno = MyDataSet.HasChanges() Or OtherChanges
        Catch ex As Exception
            Ritorno = OtherChanges
        End Try
        Return Ritorno
    End Function

    Private Sub InitializeFormState(sender As Object, al As ControlEventArgs)
        Dim FormSizeCoefficientForDPI As Double
        Using g As Graphics = Me.CreateGraphics()
            ' Scale factor from the screen DPI against the 96 DPI baseline, e.g. 144 DPI gives
            ' 1.5, so sedicino, diciottino and ventolino become 24, 27 and 30.
            FormSizeCoefficientForDPI = g.DpiX / 96
        End Using
        sedicino = 16 * FormSizeCoefficientForDPI
        diciottino = 18 * FormSizeCoefficientForDPI
        ventolino = 20 * FormSizeCoefficientForDPI

        ' The recent-files list is attached to the OpenDatabase menu item and given the product
        ' name and a size of 10.
        MruList = New GallaNor.MRU(My.Application.Info.ProductName, OpenDatabase, 10)

        _savedDisplayOrder = ""

        ' Leaves the store with a single element, at index 0.
        ReDim KeyedValues.KeyedValueStore.Entries(0)

        MyDataSet = New DataSet

        DatabaseWriting.FileDialogHelper.DeviceXml = New ECTDbClassLibrary.JalvaNo

        LIstaTabelle.PrimaryGrid.Rows.Clear()

    End Sub

    Private Sub OpenDatabaseFile(ByVal NomeFile As String)
        ' Stays True while the file loads and while the handlers of OperazioniDiCaricamento_event
        ' run, and is cleared after either branch finishes.
        AperturaDatabase_in_corso = True
        If CaricaDatabase(NomeFile) Then
            RaiseEvent OperazioniDiCaricamento_event()
        Else
            OperazioniDiAnnullamentoCaricamento()
        End If

        AperturaDatabase_in_corso = False

    End Sub

    Private Sub CaptureCellValue(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles MyDataGrid.CellBeginEdit
        Try
            ' Keeps the cell's text from before the edit; a value that CStr cannot convert is
            ' stored as an empty string.
            _lastCellValue = CStr(MyDataGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
        Catch
            _lastCellValue = ""
        End Try
    End Sub


    ''' <summary>
    ''' This handler and the next two relay clicks on three different controls as the same
    ''' Generale_Clickka event.
    ''' </summary>
    Private Sub RelayGeneraleClickFirst(sender As System.Object, e As System.EventArgs) Handles nomelab.Click
        RaiseEvent Generale_Clickka()

    End Sub

    Private Sub RelayGeneraleClickSecond(sender As Object, e As EventArgs) Handles TLP.Click
        RaiseEvent Generale_Clickka()
    End Sub

    Private Sub RelayGeneraleClickThird(sender As Object, e As EventArgs) Handles IDtb.Click
        RaiseEvent Generale_Clickka()
    End Sub

    Private Sub RefreshSelectedTableGrid(Optional ByVal SortSelectedCellsColumns As Boolean = False, Optional ByVal SetItVisible As Boolean = True)

        Dim InitialColsOrder As String = ""

        If LIstaTabelle.PrimaryGrid.SelectedRowCount = 0 Then
            Exit Sub
        End If

        ' Only the first selected row of the table list is used, even if several are selected.
        IndiceRigaSelezionataNellaGridDelleTabelle = CType(CType(LIstaTabelle.PrimaryGrid.GetSelectedRows(), System.Collections.ObjectModel.Collection(Of DevComponents.DotNetBar.SuperGrid.GridElement)).Item(0), DevComponents.DotNetBar.SuperGrid.GridRow).RowIndex

        ' If the selected table is already displayed, its current column display order is saved so
        ' it can be restored after rebinding; a different table starts with the default order.
        If NomeTabellaSelezionata = NomeTabellaPulito(CType(LIstaTabelle.PrimaryGrid.Rows.Item(IndiceRigaSelezionataNellaGridDelleTabelle), DevComponents.DotNetBar.SuperGrid.GridRow).Cells.Item("TableName").Value.ToString()) Then
            InitialColsOrder = CurrentDisplayOrder()
        Else
            NomeTabellaSelezionata = NomeTabellaPulito(CType(LIstaTabelle.PrimaryGrid.Rows.Item(IndiceRigaSelezionataNellaGridDelleTabelle), DevComponents.DotNetBar.SuperGrid.GridRow).Cells.Item("TableName").Value.ToString())
            InitialColsOrder = ""
        End If

        ' When the table exists, bind it and format the grid; otherwise unbind and hide the grid.
        If ELVENODtbTableExists(NomeTabellaSelezionata) Then

            ' Held True only while the grid is rebound and formatted, and set back to False once
            ' the filler column and rows are set up.
            _hasDifferences = True
            Dim List As New List(Of String)
            If SortSelectedCellsColumns Then
                ' Collects the names of the columns holding selected cells, each name once, in
                ' reverse enumeration order, and passes them on as the sort columns; the list
                ' stays empty unless sorting was requested.
                For an As Integer = MyDataGrid.SelectedCells.Count - 1 To 0 Step -1
                    Dim TCell As DataGridViewCell = MyDataGrid.SelectedCells(an)
                    If Not List.Contains(MyDataGrid.Columns(TCell.ColumnIndex).Name) Then List.Add(MyDataGrid.Columns(TCell.ColumnIndex).Name)
                Next
            End If

            LandaVik.DataSetUtilitiesModule.CollegaTabellaAGriglia_conOrdinamento(MyDataSet.Tables(NomeTabellaSelezionata), MyDataGrid, List)

            For Each TC As DataGridViewColumn In MyDataGrid.Columns
                ' Every column is set to programmatic sorting after binding.
                TC.SortMode = DataGridViewColumnSortMode.Programmatic

                If TC.DataPropertyName = "_ELVENO_SF_FILLER_" Then
                    TC.ReadOnly = True
                    TC.Visible = False
                End If
            Next

            For Each TR As DataGridViewRow In MyDataGrid.Rows
                ' Rows flagged in the hidden filler column are made read-only so they cannot be
                ' edited.
                If CBool(TR.Cells.Item("_ELVENO_SF_FILLER_").Value) Then
                    TR.ReadOnly = True
                End If
            Next

            _hasDifferences = False


            RidimensionaMappaColoriTabellaCorrente()

            If InitialColsOrder <> "" Then
                Dim MyArray() As String
                MyArray = Split(InitialColsOrder, ",")

                ' The saved order is applied only if it has one entry per column, e.g. "2,0,1" for
                ' three columns gives UBound 2 = 3 - 1; a failing entry is skipped and leaves that
                ' column where it is.
                If UBound(MyArray) = MyDataGrid.Columns.Count - 1 Then
                    For n As Integer = 0 To MyDataGrid.Columns.Count - 1
                        Try : MyDataGrid.Columns(n).DisplayIndex = Val(MyArray(n)) : Catch : End Try
                    Next
                End If
            End If
            _savedDisplayOrder = CurrentDisplayOrder()

            MyDataGrid.Visible = SetItVisible
            Dim RowsHeight As Integer
            Using g As Graphics = MyDataGrid.CreateGraphics()
                ' Row height is the measured height of "Mg" in the grid font plus 4, but never
                ' below diciottino, e.g. 13 + 4 = 17 is raised to 18 at 96 DPI.
                RowsHeight = CInt(LandaVik.StringModule.DimensionestringaGenerico(g, "Mg", MyDataGrid.Font).Height + 4)
            End Using

            If RowsHeight < diciottino Then RowsHeight = diciottino
            MyDataGrid.RowTemplate.Height = RowsHeight
            For Each row As DataGridViewRow In MyDataGrid.Rows
                row.Height = RowsHeight
            Next

            If _currentColumnResizeMode = 1 Then ResizeGridColumns()
        Else
            Try
                If MyDataGrid.DataSource IsNot Nothing Then
                    MyDataGrid.DataBindings.Clear()
                    MyDataGrid.DataSource = Nothing
                End If
            Catch ex As Exception
                Call GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            MyDataGrid.Visible = False
        End If


        ' Cleared on both branches, after the grid has been rebound or hidden.
        UserModifyingRowFlag = False


    End Sub

    ''' <summary>
    ''' Esegue il caricamento della tabella la cui indiceRigaTabella è stata passata
    ''' </summary>
    ''' <param name="IndiceRigaTabella"></param>
    ''' <param name="SortSelectedCellsColumns"></param>
    Public Sub EseguiCaricamentoTabella_Programmatico(ByVal IndiceRigaTabella As Integer, Optional ByVal SortSelectedCellsColumns As Boolean = False, Optional ByVal SetItVisible As Boolean = True)

        ' The table list is disabled while its selection is changed from code and re-enabled
        ' afterwards, whether or not the index was valid.
        LIstaTabelle.Enabled = False
        ' An out-of-range index changes nothing; a valid one selects exactly that row, activates
        ' its first cell, scrolls it into view and then loads the table.
        If IndiceRigaTabella >= 0 And LIstaTabelle.PrimaryGrid.Rows.Count > IndiceRigaTabella Then
            LIstaTabelle.PrimaryGrid.ClearSelectedCells()
            LIstaTabelle.PrimaryGrid.ClearSelectedRows()
            LIstaTabelle.PrimaryGrid.SetSelectedRows(IndiceRigaTabella, 1, True)
            CType(LIstaTabelle.PrimaryGrid.Rows.Item(IndiceRigaTabella), DevComponents.DotNetBar.SuperGrid.GridRow).Cells(0).SetActive()
            LIstaTabelle.PrimaryGrid.Rows.Item(IndiceRigaTabella).EnsureVisible()
            RefreshSelectedTableGrid(SortSelectedCellsColumns, SetItVisible)
            CleanTableListWrongSelections()
        End If
        LIstaTabelle.Enabled = True
    End Sub


    ''' <summary>
    ''' Maps a difference code to a background color: 0 default, -1 red, 1 or 2 gold, 3 moccasin, 4
    ''' gray; any other code leaves the cell as it is. ColoriLoc is indexed column first, then row,
    ''' unlike the grid's Rows(Ir).Cells(Ic).
    ''' </summary>
    Public Sub SetEqualColor(ByVal Ir As Integer, ByVal Ic As Integer, ByVal Differenza As Short)
        Select Case Differenza
            Case 0
                ' The cached value is compared first so a cell's style is written only when its
                ' color actually changes.
                If ColoriLoc(Ic, Ir) <> Me._defaultCellBackColorValue Then
                    MyDataGrid.Rows(Ir).Cells(Ic).Style.BackColor = Me.DefaultCellBackColor
                    ColoriLoc(Ic, Ir) = Me._defaultCellBackColorValue
                End If
            Case -1 'ALTRO ALLIAS
                If ColoriLoc(Ic, Ir) <> Me._redColorValue Then
                    MyDataGrid.Rows(Ir).Cells(Ic).Style.BackColor = Me.RedColor
                    ColoriLoc(Ic, Ir) = Me._redColorValue
                End If
            Case 3
                If ColoriLoc(Ic, Ir) <> Me._moccasinColorValue Then
                    MyDataGrid.Rows(Ir).Cells(Ic).Style.BackColor = Me.MoccasinColor
                    ColoriLoc(Ic, Ir) = Me._moccasinColorValue
                End If
            Case 1, 2
                If ColoriLoc(Ic, Ir) <> Me._goldColorValue Then
                    MyDataGrid.Rows(Ir).Cells(Ic).Style.BackColor = Me.GoldColor
                    ColoriLoc(Ic, Ir) = Me._goldColorValue
                End If
            Case 4
                If ColoriLoc(Ic, Ir) <> Me._grayColorValue Then
                    MyDataGrid.Rows(Ir).Cells(Ic).Style.BackColor = Me.GrayColor
                    ColoriLoc(Ic, Ir) = Me._grayColorValue
                End If
        End Select
    End Sub


    Private Sub OnGridColumnSorted(sender As Object, e As EventArgs) Handles MyDataGrid.Sorted
        ' The rows are copied into the DataTable in the order they now show, before the sort mode
        ' of the sorted column is touched.
        CopiaDaGraficaADataTable()
        Dim ColIndex As Integer = MyDataGrid.SortedColumn.Index
        ' The sorted column ends in Automatic sort mode, while RefreshSelectedTableGrid sets every
        ' column to Programmatic.
        MyDataGrid.Columns(ColIndex).SortMode = DataGridViewColumnSortMode.Programmatic
        MyDataGrid.Columns(ColIndex).SortMode = DataGridViewColumnSortMode.Automatic
        RaiseEvent TableSorted()
    End Sub

    Public Sub CopiaDaGraficaADataTable()
        ' The target table is the one selected in the table list, so a row must be selected there.
        Dim NomeTabellaLoc As String = NomeTabellaPulito(CType(LIstaTabelle.PrimaryGrid.Rows.Item(CType(CType(LIstaTabelle.PrimaryGrid.GetSelectedRows(), System.Collections.ObjectModel.Collection(Of DevComponents.DotNetBar.SuperGrid.GridElement)).Item(0), DevComponents.DotNetBar.SuperGrid.GridRow).RowIndex), DevComponents.DotNetBar.SuperGrid.GridRow).Cells.Item("TableName").Value.ToString())
        Dim r As Integer
        Dim c As Integer
        Dim RigheLoc As Integer
        Dim ColoneLoc As Integer
        MyDataGrid.Visible = False
        ' All grid values are first read into a copy of the table, and only then written back. The
        ' reads are finished before any row of the live table changes. The copy is positional:
        ' grid row r-1 and column c-1 must match the table's row r-1 and column c-1.
        Dim TemporaneaDyatset As DataTable = MyDataSet.Tables(NomeTabellaLoc).Copy()
        RigheLoc = TemporaneaDyatset.Rows.Count
        ColoneLoc = TemporaneaDyatset.Columns.Count
        For r = 1 To RigheLoc
            Dim RigaLoc As DataRow = MyDataSet.Tables(NomeTabellaLoc).Rows.Item(r - 1)
            For c = 1 To ColoneLoc
                TemporaneaDyatset.Rows.Item(r - 1).Item(c - 1) = MyDataGrid.Rows.Item(r - 1).Cells.Item(c - 1).Value
            Next
        Next
        For r = 1 To RigheLoc
            For c = 1 To ColoneLoc
                MyDataSet.Tables(NomeTabellaLoc).Rows(r - 1).Item(c - 1) = TemporaneaDyatset.Rows(r - 1).Item(c - 1)
            Next
        Next
        ' Afterward the cached colors no longer match the rows' new positions, so the color cache
        ' is reset.
        RiassegnaStringheEColori()
        MyDataGrid.Visible = True
    End Sub

    ''' <summary>
    ''' Resets the color cache of the selected table to the default value for every row and column;
    ''' the cells' actual styles are left unchanged. A later SetEqualColor with code 0 therefore
    ''' skips those cells, while other codes repaint them.
    ''' </summary>
    Public Sub RiassegnaStringheEColori()

        Dim i As Integer
        Dim j As Integer
        Dim RigheRadice As Integer
        Dim ColoneRadice As Integer
        Dim Nometabellaloc As String = NomeTabellaPulito(CType(LIstaTabelle.PrimaryGrid.Rows.Item(CType(CType(LIstaTabelle.PrimaryGrid.GetSelectedRows(), System.Collections.ObjectModel.Collection(Of DevComponents.DotNetBar.SuperGrid.GridElement)).Item(0), DevComponents.DotNetBar.SuperGrid.GridRow).RowIndex), DevComponents.DotNetBar.SuperGrid.GridRow).Cells.Item("TableName").Value.ToString())
        RigheRadice = MyDataSet.Tables(Nometabellaloc).Rows.Count
        ColoneRadice = MyDataSet.Tables(Nometabellaloc).Columns.Count
        For j = 0 To RigheRadice - 1
            For i = 0 To ColoneRadice - 1
                ColoriLoc(i, j) = _defaultCellBackColorValue
            Next
        Next
    End Sub


End Class
End Namespace
