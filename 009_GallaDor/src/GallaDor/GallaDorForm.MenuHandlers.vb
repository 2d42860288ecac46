' Menu, keyboard and grid handlers for a database-editing user control: they open, import, save,
' export and close the database file, switch menu items on and off to match the loaded state, and
' move values between the grid and the clipboard. Opening and importing share one sequence: set
' the opening flag, raise the activation events, close the current database, refresh the menus,
' pick a file, then call CaricaDatabase and either raise the loaded event or run
' OperazioniDiAnnullamentoCaricamento. AbilitaMenu and AbilitaMenuTabella derive menu state from
' Attivo, DatabaseFileName, MyDataSet, NomeTabellaSelezionata and SonoSolo, so they must be re-run
' after any of these change. Several handlers only raise events tagged with MyIndex, so the host
' can act on the right instance. RestorePosizione reads the four index fields that MemoPosizione
' last stored.
Imports LandaVik
Imports System.IO
Imports System.Text

Namespace GallaDor
Partial Public Class GallaDorForm
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Saves the current cell in _savedCurrentRow/_savedCurrentColumn and the first visible cell in
    ''' _savedFirstRow (row) and _savedFirstColumn (column). When either cell is Nothing, its saved pair
    ''' keeps its previous value.
    ''' </summary>
    Public Sub MemoPosizione(ByVal Grid As DataGridView)
        ' The current cell and the first visible cell are checked separately, so a grid with no
        ' current cell can still record its scroll position. RestorePosizione later reads both
        ' pairs.
        If Not Grid.CurrentCell Is Nothing Then
            Try
                _savedCurrentRow = Grid.CurrentCell.RowIndex
                _savedCurrentColumn = Grid.CurrentCell.ColumnIndex

            Catch
            End Try
        End If
        ' Any exception while reading the indices is swallowed, so a pair may be left partly
        ' updated. The following code keeps running either way.
        If Not Grid.FirstDisplayedCell Is Nothing Then
            Try
                _savedFirstRow = Grid.FirstDisplayedCell.RowIndex
                _savedFirstColumn = Grid.FirstDisplayedCell.ColumnIndex

            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Puts back the cells recorded by MemoPosizione, but only where the saved indices still fit
    ''' the grid and point at a visible column. Assigning a hidden cell to CurrentCell throws, which
    ''' is why visibility is checked first. Every failure is swallowed, so the grid may simply stay
    ''' where it is.
    ''' </summary>
    Public Sub RestorePosizione(ByVal Grid As DataGridView)
        Try
            ' The first-visible-cell restore sits inside this check too. It runs only when the
            ' saved current column is still below the column count, even if the saved first column
            ' would fit.
            If Grid.Columns.Count > _savedCurrentColumn Then
                If Grid.Columns.Item(_savedCurrentColumn).Visible Then
                    If Grid.Rows.Count > _savedCurrentRow Then
                        If Grid.CurrentCell Is Nothing Then
                            Grid.CurrentCell = Grid.Rows.Item(_savedCurrentRow).Cells(_savedCurrentColumn)

                        Else
                            ' The cell is reassigned only when it differs from the saved one. This
                            ' avoids re-triggering the cell-change events and the scrolling that
                            ' setting CurrentCell causes when it is already in place.
                            If CBool(Grid.CurrentCell.RowIndex <> _savedCurrentRow) Or _
                                    CBool(Grid.CurrentCell.ColumnIndex <> _savedCurrentColumn) Then
                                Grid.CurrentCell = Grid.Rows.Item(_savedCurrentRow).Cells(_savedCurrentColumn)
                            End If
                        End If
                    End If
                End If

                ' The same bounds-and-visibility rule is applied to the first displayed cell,
                ' which restores the scroll offset separately from the selection.
                If Grid.Columns.Count > _savedFirstColumn Then
                    If Grid.Columns.Item(_savedFirstColumn).Visible Then
                        If Grid.Rows.Count > _savedFirstRow Then
                            If Grid.FirstDisplayedCell Is Nothing Then
                                Grid.FirstDisplayedCell = Grid.Rows.Item(_savedFirstRow).Cells(_savedFirstColumn)

                            Else
                                If CBool(Grid.FirstDisplayedCell.RowIndex <> _savedFirstRow) Or _
                                        CBool(Grid.FirstDisplayedCell.ColumnIndex <> _savedFirstColumn) Then
                                    Grid.FirstDisplayedCell = Grid.Rows.Item(_savedFirstRow).Cells(_savedFirstColumn)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Handles Ctrl+C and Ctrl+V for a grid; any other key returns without marking the event
    ''' handled. A paste fills only cells that are both selected and in a writable column, starting
    ''' from the top-left corner of the selection.
    ''' </summary>
    Public Sub CopiaIncolla(ByVal Grid As DataGridView, ByVal e As KeyEventArgs)
        If (e.Control And (e.KeyCode = Keys.C)) Then
            ' Copy places the grid's own clipboard rendering of the selection on the clipboard.
            ' Handled is set so the grid does not also process the key.
            Clipboard.SetDataObject(Grid.GetClipboardContent())
            e.Handled = True
            Return
        End If
        If (Not (e.Control And (e.KeyCode = Keys.V))) Then
            Return
        End If
        ' Nothing to paste into without a selection, so the method leaves before the wait cursor
        ' is shown.
        If (Grid.SelectedCells.Count = 0) Then
            Exit Sub
        End If
        Dim mypointer As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current
        Cursor.Current = Cursors.WaitCursor

        ' Starts from the current cell and lowers both indices to the smallest row and column over
        ' the selection. Example: selected rows 3–5 and columns 2–4 with the current cell at row
        ' 4, column 3 give a start of row 3, column 2. The row and column minimums may come from
        ' different cells.
        Dim Indicer As Integer = Grid.CurrentCell.RowIndex
        Dim Indicec As Integer = Grid.CurrentCell.ColumnIndex
        Dim cella As DataGridViewCell
        For Each cella In Grid.SelectedCells
            If (cella.RowIndex < Indicer) Then
                Indicer = cella.RowIndex
            End If
            If (cella.ColumnIndex < Indicec) Then
                Indicec = cella.ColumnIndex
            End If
        Next

        ' The scroll position is captured before writing, because setting cell values can scroll
        ' the grid. It is restored at the end.
        Dim FirstDisplayedCellRowIndex As Integer = Grid.FirstDisplayedCell.RowIndex
        Dim FirstDisplayedCellColumnIndex As Integer = Grid.FirstDisplayedCell.ColumnIndex

        ' These start as the current cell and are moved to each cell actually written. The
        ' selection ends on the last pasted value.
        Dim CurrentCellRowIndex As Integer = Grid.CurrentCell.RowIndex
        Dim CurrentCellColumnIndex As Integer = Grid.CurrentCell.ColumnIndex

        ' Clipboard text is cleaned by PULISCI_STRINGA_ROWHEADER and split into lines on carriage
        ' returns only. Each line maps to one grid row, counted down from the start row.
        Dim Strings() As String = PULISCI_STRINGA_ROWHEADER(Clipboard.GetText()).Split(vbCr)
        Dim s As String
        For Each s In Strings
            ' Rows past the end of the grid are dropped rather than added.
            If (Indicer >= Grid.RowCount) Then
                Exit For
            End If
            ' An empty line still uses up a grid row, because Indicer is advanced below in every
            ' case.
            If (s.Length > 0) Then
                Dim parsed() As String
                ' Tab-separated fields map to consecutive columns from the start column. A field
                ' at offset k goes to column Indicec + k.
                parsed = s.Split(vbTab)
                Dim strlen As Integer
                For strlen = 0 To parsed.GetLength(0) - 1
                    ' A field that cleans to an empty string leaves its target cell unchanged, but
                    ' the column offset still advances.
                    If (Not (PULISCI_STRINGA(parsed(strlen)) = "")) Then
                        Try
                            ' A cell outside the selection or in a read-only column is skipped. A
                            ' column index past the grid throws inside the grid indexer, and the
                            ' outer Try swallows that.
                            If (CBool(Grid.SelectedCells.Contains(Grid(Indicec + strlen, Indicer))) AndAlso _
                                Not (Grid.Columns.Item(Indicec + strlen).ReadOnly)) Then
                                Try
                                    ' The text is converted to the cell's ValueType before
                                    ' assignment. A value that fails to convert, such as "abc" for
                                    ' an integer column, is silently skipped.
                                    Grid.Rows(Indicer).Cells(Indicec + strlen).Value = Convert.ChangeType( _
                                    PULISCI_STRINGA(parsed(strlen)), _
                                    Grid.Rows(Indicer).Cells(Indicec + strlen).ValueType)
                                    CurrentCellRowIndex = Indicer
                                    CurrentCellColumnIndex = Indicec + strlen
                                Catch
                                End Try
                            End If
                        Catch
                        End Try
                    End If
                Next
            End If
            ' Moves to the next grid row for the next clipboard line.
            Indicer = Indicer + 1
        Next

        ' Puts the selection on the last cell written, or back on the original current cell if
        ' nothing was written, then restores the scroll position captured before the paste.
        Grid.CurrentCell = Grid.Rows.Item(CurrentCellRowIndex).Cells(CurrentCellColumnIndex)
        Grid.FirstDisplayedCell = Grid.Rows.Item(FirstDisplayedCellRowIndex).Cells(FirstDisplayedCellColumnIndex)

        ' The cursor that was active before the paste is put back.
        Cursor.Current = mypointer

    End Sub

    ''' <summary>
    ''' Evento generato contestualmente a quello di MouseUp in caso di variazione dell'ordine delle colonne
    ''' </summary>
    ''' <param name="sender">Nome oggetto che genera l'evento</param>
    ''' <param name="e">Stato dei dati dell'oggetto nell'istante di generazione dell'evento</param>
    Private Sub OnSortOrderChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyDataGrid.MouseUp
        ' Fires on every mouse-up on the grid, but raises TableSorted only when the column display
        ' order has actually changed. The new order is stored first, so the next comparison uses
        ' it.
        If CurrentDisplayOrder() <> _savedDisplayOrder Then
            _savedDisplayOrder = CurrentDisplayOrder()
            RaiseEvent TableSorted()
        End If

    End Sub

    ''' <summary>
    ''' Builds a signature of the grid's column display order: each column's DisplayIndex is padded
    ''' to three digits and joined with commas, in column-collection order. Example: three columns
    ''' with DisplayIndex 2, 0, 1 give "002,000,001". A DisplayIndex of 1000 or more keeps only its
    ''' last three digits.
    ''' </summary>
    Public Function CurrentDisplayOrder() As String
        Dim s As String
        s = ""
        Dim i As Integer
        For i = 0 To MyDataGrid.Columns.Count - 1
            Dim ss As String
            ' Str adds a leading space for non-negative numbers, so Trim is needed before padding.
            ' Prefixing "000" and taking the last three characters yields the zero-padded form.
            ss = "000" & Trim(Str(MyDataGrid.Columns(i).DisplayIndex))
            s = s & ss.Substring(ss.Length - 3, 3)
            If i < (MyDataGrid.Columns.Count - 1) Then
                s = s & ","
            End If

        Next
        CurrentDisplayOrder = s

    End Function

    ''' <summary>
    ''' Evento generato dal click sul control MainSplit
    ''' </summary>
    ''' <param name="sender">Nome oggetto che genera l'evento</param>
    ''' <param name="e">Stato dei dati dell'oggetto nell'istante di generazione dell'evento</param>
    Private Sub ForwardGeneraleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainSplit.Click
        ' Passes the splitter-panel click on to the host as a general click.
        RaiseEvent Generale_Clickka()
    End Sub

    ''' <summary>
    ''' Evento lanciato dal sistema quando il cursore del mouse si sposta sulla linea che divide le due parti della form
    ''' </summary>
    ''' <param name="sender">Nome oggetto che genera l'evento</param>
    ''' <param name="e">Stato dei dati dell'oggetto nell'istante di generazione dell'evento</param>
    Private Sub OnMainSplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles MainSplit.SplitterMoved
        ' Re-exposes the splitter move with the original sender and arguments, so the host can
        ' react to layout changes.
        RaiseEvent MainSplit_SplitterMoved_export(sender, e)
    End Sub

    Private Sub OnToolbarGeneraleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainSplit.Click
        RaiseEvent Generale_Clickka()
    End Sub

    Private Sub OnMainSplitClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MainSplit.Click
        RaiseEvent Generale_Clickka()
    End Sub

    ''' <summary>
    ''' Evento lanciato dal click sul menu 'Main Database'
    ''' </summary>
    ''' <param name="sender">Nome oggetto che genera l'evento</param>
    ''' <param name="e">Stato dei dati dell'oggetto nell'istante di generazione dell'evento</param>
    Private Sub OpenDatabaseMenuClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenDatabase.Click

        ' Opens a database file in this instance. The current database is closed and the menus
        ' refreshed before the file picker appears, so cancelling leaves this instance empty.
        Dim StringDatabaseName As String
        databasemenu.HideDropDown()
        StringDatabaseName = ""
        ' This flag is held True for the whole opening sequence and cleared on every exit path
        ' below.
        AperturaDatabase_in_corso = True
        ' Marks this instance, identified by MyIndex, as the active one and recolours it before
        ' any file work begins.
        RaiseEvent SettaIndexAttivo_Event(MyIndex)
        RaiseEvent SettaColoriIndexAttivo_Event()
        ChiudiDatabase()
        AbilitaMenu()
        AbilitaMenuTabella()

        ' The picker returns the chosen path through StringDatabaseName. A False result means the
        ' user cancelled.
        If DatabaseWriting.FileDialogHelper.PickDeviceDataFile(StringDatabaseName) Then
            DatabaseFileName = StringDatabaseName
            ' The extension is compared against the bare upper-case name. For XML files the
            ' password-change item is disabled.
            If LandaVik.FileModule.GetExtension(DatabaseFileName).ToUpper = "XML" Then
                ChangeParolaMenuItem.Enabled = False
            Else
                ChangeParolaMenuItem.Enabled = True
            End If

        Else
            AperturaDatabase_in_corso = False
            Exit Sub
        End If

        ' A failed load resets the instance and shows a message. A successful one lets the host
        ' run its post-load steps.
        If Not CaricaDatabase(DatabaseFileName) Then
            OperazioniDiAnnullamentoCaricamento()
        Else
            RaiseEvent OperazioniDiCaricamento_event()
        End If

        AperturaDatabase_in_corso = False
    End Sub

    ''' <summary>
    ''' Derives menu enabled and visible states from Attivo, the extension of DatabaseFileName,
    ''' whether the file starts with an encryption header, and the version stored in the dataset. It
    ''' is also called right after closing, when Attivo is expected to be False and everything gated
    ''' on it turns off.
    ''' </summary>
    Public Sub AbilitaMenu()
        Dim Attivo1 As Boolean
        Attivo1 = Attivo

        ' Password change is offered only for an active database whose extension is none of XML,
        ' SDBX, PRLX or DLIX.
        ChangeParolaMenuItem.Enabled = Attivo1 And Not (FileModule.GetExtension(DatabaseFileName).ToUpper = "XML" Or FileModule.GetExtension(DatabaseFileName).ToUpper = "SDBX" Or _
                                                        FileModule.GetExtension(DatabaseFileName).ToUpper = "PRLX" Or FileModule.GetExtension(DatabaseFileName).ToUpper = "DLIX")


        TablesMenu.Enabled = Attivo1
        FieldsMenu.Enabled = Attivo1
        RecordMenu.Enabled = Attivo1
        CloseDatabaseMenu.Enabled = Attivo1
        SaveMenu.Enabled = Attivo1
        SaveAsMenu.Enabled = Attivo1
        Export.Enabled = Attivo1

#Region "Lettura se l'XML è criptato"
        ' The whole file is read into memory only to compare its leading bytes, as ASCII, with a
        ' fixed header string. Files shorter than the header count as not encrypted.
        Dim XmlDbIsEncrypted As Boolean
        XmlDbIsEncrypted = False
        If File.Exists(DatabaseFileName) Then
            Dim FileTypeExtension As String
            FileTypeExtension = Path.GetExtension(DatabaseFileName)
            Dim bytes As Byte()
            bytes = System.IO.File.ReadAllBytes(DatabaseFileName)
            Dim headerLength As Integer
            headerLength = Len("ENCRYPTED by ELVENOLibCrypt.dll")
            If bytes.Length >= headerLength Then
                Dim ss As String
                ss = System.Text.Encoding.ASCII.GetString(bytes, 0, headerLength)
                If ss = "ENCRYPTED by ELVENOLibCrypt.dll" Then
                    XmlDbIsEncrypted = True
                End If
            End If
        End If
#End Region

        ' These flags mark which of two version ranges the loaded dataset falls in, and they
        ' decide which port-to-older-format items are shown. Both stay False unless the TabCan,
        ' Channels and Version tables are all present.
        Dim IsPR119 As Boolean
        Dim IsPR129 As Boolean

        IsPR119 = False
        IsPR129 = False

        If Not MyDataSet Is Nothing Then
            If MyDataSet.Tables.Contains("TabCan") And MyDataSet.Tables.Contains("Channels") And MyDataSet.Tables.Contains("Version") Then
                Dim DatabaseVersion As New VersionModule.ECTVersion
                ' The version is taken from the first row of the Version table, one integer per
                ' component.
                DatabaseVersion.Major = CInt(MyDataSet.Tables("Version").Rows(0).Item("Major"))
                DatabaseVersion.Minor = CInt(MyDataSet.Tables("Version").Rows(0).Item("Minor"))
                DatabaseVersion.Build = CInt(MyDataSet.Tables("Version").Rows(0).Item("Build"))
                DatabaseVersion.Revision = CInt(MyDataSet.Tables("Version").Rows(0).Item("Revision"))


                Dim VersioneCheImporto_PR119 As New VersionModule.ECTVersion
                Dim VersioneCheImporto_PR119_successiva As New VersionModule.ECTVersion
                VersioneCheImporto_PR119.Major = 4
                VersioneCheImporto_PR119.Minor = 11
                VersioneCheImporto_PR119.Build = 0
                VersioneCheImporto_PR119.Revision = 0
                VersioneCheImporto_PR119_successiva.Major = 4
                VersioneCheImporto_PR119_successiva.Minor = 12
                VersioneCheImporto_PR119_successiva.Build = 0
                VersioneCheImporto_PR119_successiva.Revision = 0

                If VersionModule.VersioneMaggioreOUguale_COMPLETA(DatabaseVersion, VersioneCheImporto_PR119) _
                And Not VersionModule.VersioneMaggioreOUguale_COMPLETA(DatabaseVersion, VersioneCheImporto_PR119_successiva) Then
                    IsPR119 = True
                End If

                Dim VersioneCheImporto_PR129 As New VersionModule.ECTVersion
                Dim VersioneCheImporto_PR129_successiva As New VersionModule.ECTVersion
                VersioneCheImporto_PR129.Major = 4
                VersioneCheImporto_PR129.Minor = 12
                VersioneCheImporto_PR129.Build = 0
                VersioneCheImporto_PR129.Revision = 0
                VersioneCheImporto_PR129_successiva.Major = 4
                VersioneCheImporto_PR129_successiva.Minor = 13
                VersioneCheImporto_PR129_successiva.Build = 0
                VersioneCheImporto_PR129_successiva.Revision = 0

                If VersionModule.VersioneMaggioreOUguale_COMPLETA(DatabaseVersion, VersioneCheImporto_PR129) _
                And Not VersionModule.VersioneMaggioreOUguale_COMPLETA(DatabaseVersion, VersioneCheImporto_PR129_successiva) Then
                    IsPR129 = True
                End If
            End If
        End If

        ' Each port item is shown only for an active, unencrypted XML database whose version falls
        ' in the matching range. Both 4.12 ports depend on IsPR129.
        ExportDevice4_11ToDevice4_10.Visible = Attivo1 And (FileModule.GetExtension(DatabaseFileName).ToUpper = "XML") And Not XmlDbIsEncrypted _
                                    And (IsPR119)

        ExportDevice4_12ToDevice4_11.Visible = Attivo1 And (FileModule.GetExtension(DatabaseFileName).ToUpper = "XML") And Not XmlDbIsEncrypted _
                                    And (IsPR129)

        ExportDevice4_12ToDevice4_10.Visible = Attivo1 And (FileModule.GetExtension(DatabaseFileName).ToUpper = "XML") And Not XmlDbIsEncrypted _
                                    And (IsPR129)


        ' The parent Export menu is shown only when at least one of its port items can be. Its
        ' Enabled state was already set from Attivo above.
        Export.Visible = _
            Attivo1 And (FileModule.GetExtension(DatabaseFileName).ToUpper = "XML") _
            And Not XmlDbIsEncrypted _
            And ((IsPR119) Or (IsPR129))

        ColumnSizeAdjust.Enabled = Attivo1

        LIstaTabelle.Visible = Attivo1
        nomelab.Visible = Attivo1
        ' The grid is shown only when a database is active and TabellaValida accepts the current
        ' table.
        MyDataGrid.Visible = Attivo1 And TabellaValida()

    End Sub

    ''' <summary>
    ''' Evento lanciato dal click su item di menu '&Adjust All Column Width to Data in Grid'
    ''' </summary>
    ''' <param name="sender">Nome oggetto che genera l'evento</param>
    ''' <param name="e">Stato dei dati dell'oggetto nell'istante di generazione dell'evento</param>
    Private Sub OnDataGridVisibleResize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColumnSizeAdjust.Click
        ' Menu click that fits every column width to the data in the grid.
        ResizeGridColumns()
    End Sub

    ''' <summary>
    ''' Skips the work when the grid is hidden. The wait cursor covers the possibly slow
    ''' AutoResizeColumns call.
    ''' </summary>
    Private Sub ResizeGridColumns()
        If MyDataGrid.Visible Then
            Me.Cursor = Cursors.WaitCursor
            MyDataGrid.AutoResizeColumns()
            Me.Cursor = Cursors.Default
        End If
    End Sub
    ''' <summary>
    ''' Evento lanciato dal click su item di menu 'Change Password'
    ''' </summary>
    ''' <param name="sender">Nome oggetto che genera l'evento</param>
    ''' <param name="e">Stato dei dati dell'oggetto nell'istante di generazione dell'evento</param>
    Private Sub ChangePasswordClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeParolaMenuItem.Click
        ' Delegates to ChangeParolaCode, which holds the password-change logic.
        ChangeParolaCode()
    End Sub

    ''' <summary>
    ''' Evento generato in caso di click sull'elemento di menù 'Import Database'.
    ''' </summary>
    ''' <param name="sender">Nome oggetto che genera l'evento</param>
    ''' <param name="e">Stato dei dati dell'oggetto nell'istante di generazione dell'evento</param>
    Private Sub OpenEncryptedDatabaseClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportFromDDB.Click
        ' Same sequence as opening a database, but it uses the DDB picker and always disables the
        ' password-change item.
        Dim StringDatabaseName As String

        StringDatabaseName = ""
        AperturaDatabase_in_corso = True
        RaiseEvent SettaIndexAttivo_Event(MyIndex)
        RaiseEvent SettaColoriIndexAttivo_Event()
        ChiudiDatabase()
        AbilitaMenu()
        AbilitaMenuTabella()

        If DatabaseWriting.FileDialogHelper.PickDdbFile(StringDatabaseName) Then
            DatabaseFileName = StringDatabaseName
            ChangeParolaMenuItem.Enabled = False
        Else
            AperturaDatabase_in_corso = False
            Exit Sub
        End If

        ' The opening flag is cleared on the failure branch and again after the If, so it ends
        ' False on both paths.
        If Not CaricaDatabase(DatabaseFileName) Then
            OperazioniDiAnnullamentoCaricamento()
            AperturaDatabase_in_corso = False
        Else
            RaiseEvent OperazioniDiCaricamento_event()
        End If

        AperturaDatabase_in_corso = False
    End Sub

    ''' <summary>
    ''' Prompts for a DDB target path and writes the current dataset there. DatabaseFileName is left
    ''' as it was, unlike Save As.
    ''' </summary>
    Private Sub ExportDdbClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportToDDB.Click
        Dim f As String
        f = DatabaseFileName
        If EsportaDDBSecco(f) Then
            SuperSalvaDatabase(f, MyDataSet)
        End If

    End Sub

    ''' <summary>
    ''' Writes to the current path, then runs the save completion step for the same path.
    ''' </summary>
    Private Sub SaveDatabaseClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveMenu.Click
        SuperSalvaDatabase(DatabaseFileName, MyDataSet)
        SalvaDatabase_Completamento(DatabaseFileName)
    End Sub

    ''' <summary>
    ''' On confirmation, the chosen path becomes the new DatabaseFileName. OtherChanges is set
    ''' before saving and completing.
    ''' </summary>
    Private Sub SaveAsDatabaseClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveAsMenu.Click
        Dim f As String
        f = DatabaseFileName
        If SaveDialogMacro(f) Then
            DatabaseFileName = f
            OtherChanges = True
            SuperSalvaDatabase(DatabaseFileName, MyDataSet)
            SalvaDatabase_Completamento(DatabaseFileName)
        End If

    End Sub

    ''' <summary>
    ''' Shows a save dialog filtered to the current file's extension and returns True when a path
    ''' was chosen. The path comes back through Nomefile, and callers read it only on True.
    ''' </summary>
    Public Function SaveDialogMacro(ByRef Nomefile As String) As Boolean
        Dim Titolo As String
        Dim DefaultName As String
        Dim InitialDirectory As String
        Dim DefaultDirectory As String
        Dim DatabaseName As String
        Dim DatabaseVersion As String
        Dim Filter As String

        DatabaseName = ""
        DatabaseVersion = ""

        Dim puntatoreEstensioneFileDesiderata As String = ""

        Dim ControlloFiltroSuXdb As Boolean 'dummy, non utilizzata qui

        ' SplitFilePath fills its ByRef outputs from the current path. Only the fourth output is
        ' used after this call.
        DatabaseWriting.FileDialogHelper.SplitFilePath(Nomefile, DatabaseName, DatabaseVersion, puntatoreEstensioneFileDesiderata, ControlloFiltroSuXdb)

        InitialDirectory = puntatoreEstensioneFileDesiderata

        ' Nomefile is cleared so that it holds only what the dialog returns.
        Nomefile = ""
        Titolo = "Save to " & puntatoreEstensioneFileDesiderata & " file"
        DefaultName = ""
        DefaultDirectory = ""
        ' Example: if the fourth output were ".XML", the filter would read "Data
        ' Files(*.XML)|*.XML".
        Filter = "Data Files(*" & puntatoreEstensioneFileDesiderata & ")|*" & puntatoreEstensioneFileDesiderata
        Dim SaveFileDialog1 As New SaveFileDialog
        Return DatabaseWriting.FileDialogHelper.ShowSaveDialog(SaveFileDialog1, Nomefile, Titolo, DefaultName, InitialDirectory, DefaultDirectory, Filter)


    End Function

    ''' <summary>
    ''' Same flow as SaveDialogMacro, but the title and filter are fixed to DDB files whatever the
    ''' current extension.
    ''' </summary>
    Public Function EsportaDDBSecco(ByRef Nomefile As String) As Boolean
        Dim Titolo As String
        Dim DefaultName As String
        Dim InitialDirectory As String
        Dim DefaultDirectory As String
        Dim DatabaseName As String
        Dim DatabaseVersion As String
        Dim Filter As String

        DatabaseName = ""
        DatabaseVersion = ""
        Dim puntatoreEstensioneFileDesiderata As String = ""
        Dim ControlloFiltroSuXdb As Boolean 'dummy, non utilizzata qui
        DatabaseWriting.FileDialogHelper.SplitFilePath(Nomefile, DatabaseName, DatabaseVersion, puntatoreEstensioneFileDesiderata, ControlloFiltroSuXdb)
        InitialDirectory = puntatoreEstensioneFileDesiderata
        Nomefile = ""
        Titolo = "Export to DDB"
        DefaultName = ""
        DefaultDirectory = ""
        Filter = "Device Data Files(*.DDB)|*.DDB"
        Dim SaveFileDialog1 As New SaveFileDialog
        Return DatabaseWriting.FileDialogHelper.ShowSaveDialog(SaveFileDialog1, Nomefile, Titolo, DefaultName, InitialDirectory, DefaultDirectory, Filter)


    End Function

    ''' <summary>
    ''' Evento lanciato dal click su item di menu 'Close'
    ''' </summary>
    ''' <param name="sender">Nome oggetto che genera l'evento</param>
    ''' <param name="e">Stato dei dati dell'oggetto nell'istante di generazione dell'evento</param>
    Private Sub CloseDatabaseClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseDatabaseMenu.Click
        ' Closes the database and refreshes the main menus. It then asks the host to redraw the
        ' difference highlighting for the selected table and the list of differing tables.
        ChiudiDatabase()
        AbilitaMenu()
        RaiseEvent EvidenziaDifferenzeTabella_event(IndiceRigaSelezionataNellaGridDelleTabelle, True, MyIndex)
        RaiseEvent MostraTabelleDiverseInLista_event()
    End Sub

    ''' <summary>
    ''' The grid is hidden during the reload. The table at the selected list index is reloaded, its
    ''' differences are highlighted again, and the instance is flagged as changed.
    ''' </summary>
    Private Sub ReloadTableClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ELVENOXdbPOPSortBySelectedAreaColumns.Click
        MyDataGrid.Visible = False
        EseguiCaricamentoTabella_Programmatico(IndiceRigaSelezionataNellaGridDelleTabelle, True, True)
        RaiseEvent EvidenziaDifferenzeTabella_event(IndiceRigaSelezionataNellaGridDelleTabelle, True, MyIndex)
        OtherChanges = True
    End Sub

    Private Sub AddTableClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddTableMenu.Click
        AddTable()
    End Sub
    ''' <summary>
    ''' Evento lanciato dal click su item di menu 'Delete'
    ''' </summary>
    ''' <param name="sender">Nome oggetto che genera l'evento</param>
    ''' <param name="e">Stato dei dati dell'oggetto nell'istante di generazione dell'evento</param>
    Private Sub RemoveTableClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ELVENOXdbRemoveTableMenu.Click, ELVENOXdbRemoveTablePOP.Click
        ' Both the main-menu and pop-up items call the same routine.
        ELVENODtbRemoveTable()
    End Sub

    Private Sub RenameTableClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ELVENOXdbRenameTableMenu.Click, ELVENOXdbRenameTablePOP.Click
        ' Both the main-menu and pop-up items call the same routine.
        ELVENODtbRenameTable()
    End Sub

    ''' <summary>
    ''' Evento lanciato dal click su item di menu 'Add'
    ''' </summary>
    ''' <param name="sender">Nome oggetto che genera l'evento</param>
    ''' <param name="e">Stato dei dati dell'oggetto nell'istante di generazione dell'evento</param>
    Private Sub AddFieldClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ELVENOXdbMainMenuAddFieldMenu.Click
        ' Delegates to AddField for adding a field to the selected table.
        AddField()
    End Sub

    ''' <summary>
    ''' Evento lanciato dal click per selezionata rename
    ''' </summary>
    ''' <param name="sender">Nome oggetto che genera l'evento</param>
    ''' <param name="e">Stato dei dati dell'oggetto nell'istante di generazione dell'evento</param>
    Private Sub RenameFieldClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ELVENOXdbMainMenuRenameFieldMenu.Click, ELVENOXdbPOPRenameField.Click
        ' Both the main-menu and pop-up rename items call the same routine.
        ELVENODtbRenameField()
    End Sub
    ''' <summary>
    ''' Evento lanciato dal click su item di menu 'Remove field' (funzione rimuovi/ripristina campo)
    ''' </summary>
    ''' <param name="sender">Nome oggetto che genera l'evento</param>
    ''' <param name="e">Stato dei dati dell'oggetto nell'istante di generazione dell'evento</param>
    Private Sub RemoveFieldClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ELVENOXdbMainMenuRemoveFieldMenu.Click, ELVENOXdbPOPRemoveField.Click
        ' Both the main-menu and pop-up remove items call the same routine.
        ELVENODtbTableRemoveField()
    End Sub
    ''' <summary>
    ''' Evento lanciato dal click su item di menu 'Remove record' ('Main menu' + popup menu)
    ''' </summary>
    ''' <param name="sender">Nome oggetto che genera l'evento</param>
    ''' <param name="e">Stato dei dati dell'oggetto nell'istante di generazione dell'evento</param>
    Private Sub RemoveRecordClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ELVENOXdbMainMenuRemoveRecord.Click, ELVENOXdbPOPRemoveRecord.Click
        ' Both the main-menu and pop-up remove items call the same routine.
        ELVENODtbTableRemoveRecord()
    End Sub
    ''' <summary>
    ''' Evento lanciato dal click su item di menu 'Add Record'
    ''' </summary>
    ''' <param name="sender">Nome oggetto che genera l'evento</param>
    ''' <param name="e">Stato dei dati dell'oggetto nell'istante di generazione dell'evento</param>
    Private Sub AddRecordClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ELVENOXdbMainMenuAddRecordMenu.Click
        ' Delegates to EFIdtbTableAddRecord for adding a record to the selected table.
        EFIdtbTableAddRecord()
    End Sub

    ''' <summary>
    ''' checks if the item about column manipulation can be enabled (basically, if a table is selected or not)
    ''' </summary>
    Public Sub AbilitaMenuTabella()
        'check if your table has more than two columns,
        'this is necessary because you can erase db columns,
        'and there are two columns that are always present

        If MyDataSet Is Nothing Or NomeTabellaSelezionata Is Nothing Then

            ' With no dataset or no selected table, each item in this method is disabled. Any
            ' exception while checking also disables the item.
            ELVENOXdbMainMenuRemoveFieldMenu.Enabled = False
        Else

            'check if the current table has more than two columns
            Try
                If MyDataSet.Tables.Contains(NomeTabellaSelezionata) Then
                    ' Remove Field needs more than two columns, SonoSolo and at least one row.
                    ' Example: a table with 3 columns and 0 rows keeps the item disabled.
                    ELVENOXdbMainMenuRemoveFieldMenu.Enabled = CBool(MyDataSet.Tables(NomeTabellaSelezionata).Columns.Count > 2) And SonoSolo _
                                                            And CBool(MyDataSet.Tables(NomeTabellaSelezionata).Rows.Count > 0)
                Else
                    ELVENOXdbMainMenuRemoveFieldMenu.Enabled = False
                End If
            Catch
                ELVENOXdbMainMenuRemoveFieldMenu.Enabled = False
            End Try
        End If

        If MyDataSet Is Nothing Or NomeTabellaSelezionata Is Nothing Then

            ELVENOXdbPOPRemoveField.Enabled = False
        Else
            'check if the current table has more than two columns
            Try
                If MyDataSet.Tables.Contains(NomeTabellaSelezionata) Then
                    ' The pop-up Remove Field item follows the same rule as the main-menu one.
                    ELVENOXdbPOPRemoveField.Enabled = CBool(MyDataSet.Tables(NomeTabellaSelezionata).Columns.Count > 2) And SonoSolo _
                                                    And CBool(MyDataSet.Tables(NomeTabellaSelezionata).Rows.Count > 0)
                Else
                    ELVENOXdbPOPRemoveField.Enabled = False
                End If
            Catch
                ELVENOXdbPOPRemoveField.Enabled = False
            End Try
        End If


        If MyDataSet Is Nothing Or NomeTabellaSelezionata Is Nothing Then

            ELVENOXdbMainMenuRenameFieldMenu.Enabled = False
        Else
            'check if the current table is not empty
            Try
                If MyDataSet.Tables.Contains(NomeTabellaSelezionata) Then
                    ' Renaming needs SonoSolo and a non-empty table. The column count does not
                    ' matter here.
                    ELVENOXdbMainMenuRenameFieldMenu.Enabled = SonoSolo And CBool(MyDataSet.Tables(NomeTabellaSelezionata).Rows.Count > 0)
                Else
                    ELVENOXdbMainMenuRenameFieldMenu.Enabled = False
                End If
            Catch
                ELVENOXdbMainMenuRenameFieldMenu.Enabled = False
            End Try
        End If


        If MyDataSet Is Nothing Or NomeTabellaSelezionata Is Nothing Then

            ELVENOXdbPOPRenameField.Enabled = False
        Else
            'check if the current table is not empty
            Try
                If MyDataSet.Tables.Contains(NomeTabellaSelezionata) Then
                    ' The pop-up Rename Field item follows the same rule as the main-menu one.
                    ELVENOXdbPOPRenameField.Enabled = SonoSolo And CBool(MyDataSet.Tables(NomeTabellaSelezionata).Rows.Count > 0)
                Else
                    ELVENOXdbPOPRenameField.Enabled = False
                End If
            Catch
                ELVENOXdbPOPRenameField.Enabled = False
            End Try
        End If


        Try
            ' Adding a field depends only on SonoSolo, even with no table selected.
            ELVENOXdbMainMenuAddFieldMenu.Enabled = SonoSolo

        Catch
            ELVENOXdbMainMenuAddFieldMenu.Enabled = False
        End Try

        If MyDataSet Is Nothing Or NomeTabellaSelezionata Is Nothing Then

            ELVENOXdbMainMenuRemoveRecord.Enabled = False
        Else

            'check if the current table has more than 0 rows
            Try
                If MyDataSet.Tables.Contains(NomeTabellaSelezionata) Then
                    ' Removing a record needs at least one row in the selected table.
                    ELVENOXdbMainMenuRemoveRecord.Enabled = CBool(MyDataSet.Tables(NomeTabellaSelezionata).Rows.Count > 0)
                Else
                    ELVENOXdbMainMenuRemoveRecord.Enabled = False
                End If
            Catch
                ELVENOXdbMainMenuRemoveRecord.Enabled = False
            End Try
        End If

        Try
            ' In Visual Basic, Nothing compares equal to "", so both a missing and an empty table
            ' name disable Add Record.
            ELVENOXdbMainMenuAddRecordMenu.Enabled = NomeTabellaSelezionata <> ""

        Catch
            ELVENOXdbMainMenuAddRecordMenu.Enabled = False
        End Try

        'check if you can remove a table (if there are more than one table)
        If MyDataSet Is Nothing Or NomeTabellaSelezionata Is Nothing Then

            ELVENOXdbRemoveTableMenu.Enabled = False
        Else

            'check if the current tableset has more than one table
            Try

                ' Removing a table is allowed only while the dataset holds more than one table, so
                ' the last table cannot be removed.
                ELVENOXdbRemoveTableMenu.Enabled = CBool(MyDataSet.Tables.Count > 1)
            Catch
                ELVENOXdbRemoveTableMenu.Enabled = False
            End Try
        End If

    End Sub


    ''' <summary>
    ''' Funzione richiamata in caso di selezione di un file in formato XDB da aprire
    ''' </summary>
    Public Function ScegliFileOpen(ByRef FileDialog As OpenFileDialog, ByRef Filename As String, ByVal Titolo As String, _
                                    ByVal DefaultName As String, ByVal DefaultExt As String, ByVal DefaultDirectory As String, _
                                    ByVal FilterString As String) As Boolean
        ' Any error jumps to L1, which clears Filename and leaves through L0. The function then
        ' returns its default False.
        On Error GoTo L1
        FileDialog.InitialDirectory = DefaultDirectory
        FileDialog.FileName = DefaultName
        FileDialog.Title = Titolo
        FileDialog.DefaultExt = DefaultExt
        FileDialog.Filter = FilterString

        ' The dialog's result value is ignored. Success is judged only from the FileName left on
        ' the dialog.
        FileDialog.ShowDialog()

        If Not Trim(FileDialog.FileName) = "" Then
            ' The name is trimmed and upper-cased. Example: " c:\data\a.xdb " becomes
            ' "C:\DATA\A.XDB".
            Filename = UCase(Trim(FileDialog.FileName))
            Return True
        Else
            Filename = UCase(Trim(FileDialog.FileName))
            Return False
        End If
L0:
        Exit Function
L1:
        Filename = ""
        Resume L0

    End Function

    ''' <summary>
    ''' Annulla le operazioni in caso di caricamento non avvenuto
    ''' </summary>
    Public Sub OperazioniDiAnnullamentoCaricamento()
        ' Attivo is cleared first, so the two menu refreshes turn off every item that depends on
        ' it.
        Attivo = False
        AbilitaMenu()
        AbilitaMenuTabella()

#Region "Lettura se l'XML è criptato"
        Dim XmlDbIsEncrypted As Boolean
        XmlDbIsEncrypted = False
        ' The encryption header is checked only to choose the message text. DatabaseFileName must
        ' still hold the failed path here and in the messages below.
        If File.Exists(DatabaseFileName) Then
            Dim bytes As Byte()
            bytes = System.IO.File.ReadAllBytes(DatabaseFileName)
            Dim headerLength As Integer
            headerLength = Len("ENCRYPTED by ELVENOLibCrypt.dll")
            If bytes.Length >= headerLength Then
                Dim ss As String
                ss = System.Text.Encoding.ASCII.GetString(bytes, 0, headerLength)
                If ss = "ENCRYPTED by ELVENOLibCrypt.dll" Then
                    XmlDbIsEncrypted = True
                End If
            End If
        End If
#End Region

        If XmlDbIsEncrypted Then
            ' The encrypted case gets an extra line explaining why the file could not be loaded.
            MsgBox("Can't load '" & DatabaseFileName & "'" & vbCrLf & vbCrLf & _
                   "The file is encrypted." _
                   , , "!!")
        Else
            MsgBox("Can't load '" & DatabaseFileName & "'", , "!!")
        End If
        ' Both stored encryption values are cleared after a failed load.
        Criptok_Originale = ""
        Criptok_Modificata = ""

        ' AcceptChanges keeps whatever was partly loaded from counting as pending edits.
        ' OtherChanges is cleared for the same reason.
        MyDataSet.AcceptChanges()
        OtherChanges = False
        ' The path is cleared last, after the header check and messages have used it.
        DatabaseFileName = ""

    End Sub

    Private Sub ClonePopClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClonePOP.Click
        ' Forwards the clone request with MyIndex, so the host knows which instance it came from.
        RaiseEvent ClonePOP_event(sender, e, MyIndex)

    End Sub

    Private Sub CloneSelectedAreaPopClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ELVENOXdbPOPCloneSelectedArea.Click
        ' Forwards the clone-selected-area request with MyIndex, in the same way as the clone
        ' item.
        RaiseEvent CloneSelectedAreaPOP_event(sender, e, MyIndex)

    End Sub


    ''' <summary>
    ''' Gestione eventuale chiusura menu se viene cliccata una qualsiasi parte dello stesso
    ''' </summary>
    Private Sub OnToolStripItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStrip1.ItemClicked
        ' Any toolbar item click is reported to the host as a general click.
        RaiseEvent Generale_Clickka()
    End Sub


    Private Sub Port12To11Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportDevice4_12ToDevice4_11.Click
        ' Runs the conversion to the 4.11 format.
        Porta12a11()
    End Sub

    Private Sub Port11To10Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportDevice4_11ToDevice4_10.Click
        ' Both the 4.11 and the 4.12 to-4.10 items call the same converter.
        Porta11o12a10()
    End Sub


    Private Sub Port11To10ItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportDevice4_12ToDevice4_10.Click
        ' Shares the converter with the 4.11-to-4.10 item.
        Porta11o12a10()
    End Sub

    ''' <summary>
    ''' True only when the CalibrationSharedAxes table exists and has at least one row. Otherwise,
    ''' including with no dataset, it returns False.
    ''' </summary>
    Public Function DatabaseContieneAssiCondivisi() As Boolean
        If Not MyDataSet Is Nothing Then
            If MyDataSet.Tables.Contains("CalibrationSharedAxes") Then
                If MyDataSet.Tables("CalibrationSharedAxes").Rows.Count > 0 Then
                    Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Looks only at the first row of CommunicationLineSettings. It returns True when either its
    ''' Line or its Line_Kernel column, where present, equals "K-LINE" exactly.
    ''' </summary>
    Public Function DatabaseContieneRiferimentiALineaK() As Boolean
        If Not MyDataSet Is Nothing Then
            If MyDataSet.Tables.Contains("CommunicationLineSettings") Then
                If MyDataSet.Tables("CommunicationLineSettings").Rows.Count > 0 Then

                    If MyDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
                        If CStr(MyDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Line")) = "K-LINE" Then
                            Return True
                        End If
                    End If
                    If MyDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line_Kernel") Then
                        If CStr(MyDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Line_Kernel")) = "K-LINE" Then
                            Return True
                        End If
                    End If
                End If
            End If
        End If
        ' Reached when the dataset, the table, a row or a matching value is missing.
        Return False
    End Function
End Class
End Namespace
