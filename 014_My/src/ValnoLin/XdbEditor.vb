' Main window that hosts two database editor controls side by side and keeps them in step for
' comparison. Load calls Inizializzazioni, which runs the database server search and agent setup,
' creates exactly two controls and subscribes small 0/1 wrappers to their events; each wrapper
' passes its index to a shared DbControls_X_ handler that acts on the opposite control. These
' handlers mirror list and grid scrolling, cell selection and splitter moves, and call
' DatabaseComparer to reload and compare after tables, fields or records change. Flags set before
' touching the other control and cleared afterwards block re-entry. Arrow buttons and Alt keys
' walk the active side's differing rows.
Imports Microsoft.Win32
Imports LandaVik
Imports GallaNor
Imports IxneLor
Imports GallaNor.CommonModuleAC
Imports System.Runtime.InteropServices
Imports DatabaseComparison


Namespace ValnoLin
''' <summary>
''' Form principale del programma
''' </summary>
''' <remarks></remarks>
Public Class XdbEditor

    ' flag usato durante gli scroll delle tabelle
    Private Flag_scroll_in_corso As Boolean = False


    Private ultimoNomeTabellaCaricata() As Byte = New Byte(100) {}

    ''' <summary>
    ''' Stays False while Inizializzazioni runs so that Resize events raised during start-up do not
    ''' call ResizeDbControls before the two controls have been created and added; Load sets it True
    ''' once initialization is done.
    ''' </summary>
    Private Tabelle_diverse_Disponibile As Boolean

    ''' <summary>
    ''' Text returned by the excluded-fields dialog through its OkNewList event. It is reset to
    ''' empty before each dialog so only text delivered during that dialog is saved, then split into
    ''' lines once the dialog returns OK.
    ''' </summary>
    Private SalvaListaCStr As String

    ''' <summary>
    ''' Saved grid positions. MemoPosizione appends one entry per call and RestorePosizione takes
    ''' and removes the first entry matching a grid's name and control index, so calls must be
    ''' paired per grid, with the save before the restore.
    ''' </summary>
    Public MemoPosizioni As New List(Of GridCoordinates)


    ''' <summary>
    ''' Strutuine che memorizza un oggetto della grid
    ''' </summary>
    ''' <remarks></remarks>
    Structure GridCoordinates
        ''' <summary>
        ''' Row and column of the grid's current cell, or -1 when there was none; a column of -1
        ''' tells RestorePosizione not to set the current cell.
        ''' </summary>
        Dim R_CellaCorrente As Integer
        Dim C_CellaCorrente As Integer
        Dim R_PrimaColonnaHiddenWidth As Integer
        ''' <summary>
        ''' Row and column of the first displayed cell, left at -1 when the grid was hidden or empty
        ''' at save time; RestorePosizione skips scrolling when the row is negative.
        ''' </summary>
        Dim R_PrimaCellaVisibile As Integer
        Dim C_PrimaCellaVisibile As Integer
        ''' <summary>
        ''' Horizontal scroll position in pixels, 0 when it was not captured.
        ''' </summary>
        Dim HorizontalScrollingOffset As Integer
        ''' <summary>
        ''' Grid name and control index together form the lookup key in RestorePosizione, so grids
        ''' with the same name in the two controls keep separate entries.
        ''' </summary>
        Dim ControlName As String
        Dim ControlIndex As Integer

        ''' <summary>
        ''' Sets the -1 sentinels. It must run on every new instance, because a structure's fields
        ''' default to 0, which would look like a real cell at row 0, column 0.
        ''' </summary>
        Sub Initialize()
            R_CellaCorrente = -1
            C_CellaCorrente = -1
            R_PrimaCellaVisibile = -1
            C_PrimaCellaVisibile = -1
            ControlName = ""
            HorizontalScrollingOffset = 0
        End Sub
    End Structure


    ''' <summary>
    ''' Builds the designer controls and sets the window icon; the two database controls are created
    ''' later, during Load, by Inizializzazioni.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Icon = My.Resources.database
    End Sub


#Region " My necessary code for WithEvents "

    <DllImport("user32.dll")> _
    Private Shared Function GetAsyncKeyState(ByVal vKey As Keys) As Short
    End Function
#End Region


#Region "Form events control"
    ''' <summary>
    ''' chiude il databse e pulisce un po la memoria
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub XdbEditor_FormClosing(ByVal e As Object, ByVal o As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Closes the database of both controls; this needs the two-element array built by
        ' Inizializzazioni.
        DatabaseComparer.GetDbControls()(0).ChiudiDatabase()
        DatabaseComparer.GetDbControls()(1).ChiudiDatabase()

        DatabaseComparer.DevicesXml.Dispose()

        ' Each teardown step sits in its own Try with an empty Catch so a failure in one step does
        ' not skip the rest. For both remoting helpers the order is EndRemoting, then Dispose,
        ' then clearing the starter and the remote object references.
        Try
            DatabaseComparer.RemoteDeviceManagerStarter.EndRemoting()
        Catch
        End Try
        Try
            DatabaseComparer.RemoteDeviceManagerStarter.Dispose()
        Catch
        End Try
        Try
            DatabaseComparer.RemoteDeviceManagerStarter = Nothing
        Catch
        End Try

        Try
            DatabaseComparer.RemoteDeviceManager = Nothing
        Catch
        End Try


        ' Same sequence for the agent objects filled by Inizializzazione32AgentRemoting during
        ' start-up.
        Try
            DatabaseComparer.Remotable32AgentStarter.EndRemoting()
        Catch
        End Try
        Try
            DatabaseComparer.Remotable32AgentStarter.Dispose()
        Catch
        End Try
        Try
            DatabaseComparer.Remotable32AgentStarter = Nothing
        Catch
        End Try

        Try
            DatabaseComparer.Remotable32Agent = Nothing
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Più che altro fa tutte le inizializzazioni. In realtà essendo di uso standalone e non remoto
    ''' Il server di DB deve essere in locale. Il programma fa partire in locale la servere di DB ed il thinker32, se non sono già partiti.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub XdbEditor_Load(ByVal e As Object, ByVal o As System.EventArgs) Handles Me.Load


        ' Kept False while initializing so XdbEditor_Resize ignores resize events until both
        ' controls exist.
        Tabelle_diverse_Disponibile = False

        ' inzializzazioni varie
        Inizializzazioni()

        Tabelle_diverse_Disponibile = True

        ' First layout of the two controls, now that Inizializzazioni has added them to
        ' PannelloContenitore.
        DatabaseComparer.ResizeDbControls()

        ChangeFont()

        ' Aggiusta imposta l'allienaento automatico delle colonne
        DatabaseComparer.GetColumnResizeMode()
        ' Setting SelectedIndex raises AutomaticColumnSizeAdjustment_SelectedIndexChanged when the
        ' value changes, which saves the mode back to the settings and pushes it to both controls.
        AutomaticColumnSizeAdjustment.SelectedIndex = DatabaseComparer.ColumnResizeMode

        ' Maximizing raises Resize, and with the flag now True the controls are laid out again for
        ' the full window.
        WindowState = FormWindowState.Maximized

        Me.Enabled = True

        Icon = My.Resources.database

    End Sub

    ''' <summary>
    ''' Uscita dal programma
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EndMenu_Click(ByVal e As Object, ByVal o As System.EventArgs) Handles EndMenu.Click
        ' Closing raises XdbEditor_FormClosing, which closes both databases and shuts down the
        ' remoting objects.
        Me.Close()
    End Sub
#End Region

#Region "Menu dei modi di comparazione"
    ''' <summary>
    ''' Passa al modo di comparazione 2
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub TwoMenu_Click(ByVal e As Object, ByVal o As System.EventArgs) Handles TwoMenu.Click

        'toggle il modo
        If Not TwoMenu.Checked Then
            ' Switching to mode 2 only swaps the menu checks; ActiveIndex and the single and split
            ' view indexes keep their current values.
            TwoMenu.Checked = True
            OneMenu.Checked = False
        End If


        ' Relayout and recolour run on every click, even when mode 2 was already checked.
        DatabaseComparer.ResizeDbControls()

        DatabaseComparer.UpdatePanelColors()

    End Sub

    ''' <summary>
    ''' Passa al modo di comparazione 1
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OneMenu_Click(ByVal e As Object, ByVal o As System.EventArgs) Handles OneMenu.Click

        ' The work runs only on an actual switch; clicking an already checked item just relayouts
        ' and recolours below.
        If Not OneMenu.Checked Then

            'toggle il modo
            OneMenu.Checked = True
            TwoMenu.Checked = False

            ' The single view takes control 1 when its Attivo is True, otherwise control 0.
            ' ActiveIndex, SingleViewIndex and SplitViewIndex are set together so the three always
            ' agree after the switch.
            If DatabaseComparer.GetDbControls()(1).Attivo Then
                DatabaseComparer.ActiveIndex = 1
                DatabaseComparer.SingleViewIndex = 1
                DatabaseComparer.SplitViewIndex = 0
            Else
                DatabaseComparer.ActiveIndex = 0
                DatabaseComparer.SingleViewIndex = 0
                DatabaseComparer.SplitViewIndex = 1
            End If

            ' The chosen control is marked as the only one shown, and its general and table menus
            ' are refreshed for single mode.
            DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).SonoSolo = True
            DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).AbilitaMenu()
            DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).AbilitaMenuTabella()

            ' When a table is selected in the chosen control's list, CompareSelectedTable runs
            ' again with that list row and the chosen index.
            If DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).LIstaTabelle.PrimaryGrid.GetSelectedRows.Count > 0 Then
                DatabaseComparer.CompareSelectedTable(DirectCast(DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).LIstaTabelle.PrimaryGrid.GetSelectedRows(0), DevComponents.DotNetBar.SuperGrid.GridRow).RowIndex, True, DatabaseComparer.ActiveIndex)
            End If

            DatabaseComparer.RefreshTables()

            ' The excluded-fields menu entry is hidden once mode 1 is selected.
            ListOfExcludedFieldsToolStripMenuItem.Visible = False
        End If

        DatabaseComparer.ResizeDbControls()

        DatabaseComparer.UpdatePanelColors()

    End Sub



#End Region


    ''' <summary>
    ''' tiene aggiornata la grid (la prima) a seconda della larghezza
    ''' della parte di schermo dedicata
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub XdbEditor_Resize(ByVal e As Object, ByVal o As System.EventArgs) Handles Me.Resize

        ' Before Load finishes initializing, the flag is False and resize events are ignored.
        If Tabelle_diverse_Disponibile Then
            DatabaseComparer.ResizeDbControls()
        End If

    End Sub

    ''' <summary>
    ''' gestisce l'allineamento scorrevole delle liste
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DbControls_X_ListaTabelleScrolla(ByVal e As Object, ByVal o As DevComponents.DotNetBar.SuperGrid.GridScrollEventArgs)
        ' The flag is shared with DbControls_X_ListaTabelleScrolla1. If EnsureVisible below raises
        ' a scroll event on the other list, that handler finds the flag set and returns at once
        ' instead of scrolling this list back.
        If Flag_scroll_in_corso Then Exit Sub
        Flag_scroll_in_corso = True
        ' Aligns list 1 to list 0; Inizializzazioni wires this handler to control 0's
        ' ListaTabelle_Scrolla.
        If DatabaseComparer.GetDbControls()(1) IsNot Nothing Then

            If DatabaseComparer.GetDbControls()(1).Attivo Then

                ' The row-count tests keep the index inside list 1. Example: list 0 shows rows 40
                ' to 60 and list 1 has 50 rows, so row 60 is skipped and only row 40 is brought
                ' into view.
                If DatabaseComparer.GetDbControls()(1).LIstaTabelle.PrimaryGrid.Rows.Count > DatabaseComparer.GetDbControls()(0).LIstaTabelle.PrimaryGrid.LastOnScreenRowIndex Then
                    ' The last on-screen row is brought into view first and the first on-screen
                    ' row second, so the second call decides where list 1 ends up when both cannot
                    ' fit.
                    DatabaseComparer.GetDbControls()(1).LIstaTabelle.PrimaryGrid.Rows(DatabaseComparer.GetDbControls()(0).LIstaTabelle.PrimaryGrid.LastOnScreenRowIndex).EnsureVisible()
                End If
                If DatabaseComparer.GetDbControls()(1).LIstaTabelle.PrimaryGrid.Rows.Count > DatabaseComparer.GetDbControls()(0).LIstaTabelle.PrimaryGrid.FirstOnScreenRowIndex Then
                    DatabaseComparer.GetDbControls()(1).LIstaTabelle.PrimaryGrid.Rows(DatabaseComparer.GetDbControls()(0).LIstaTabelle.PrimaryGrid.FirstOnScreenRowIndex).EnsureVisible()
                End If

            End If
        End If
        Flag_scroll_in_corso = False
    End Sub

    ''' <summary>
    ''' gestisce l'allineamento scorrevole delle liste
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DbControls_X_ListaTabelleScrolla1(ByVal e As Object, ByVal o As DevComponents.DotNetBar.SuperGrid.GridScrollEventArgs)
        ' Mirror of the handler above: a scroll of control 1's list aligns list 0, guarded by the
        ' same shared flag.
        If Flag_scroll_in_corso Then Exit Sub
        Flag_scroll_in_corso = True
        If DatabaseComparer.GetDbControls()(0) IsNot Nothing Then

            If DatabaseComparer.GetDbControls()(0).Attivo Then
                If DatabaseComparer.GetDbControls()(0).LIstaTabelle.PrimaryGrid.Rows.Count > DatabaseComparer.GetDbControls()(1).LIstaTabelle.PrimaryGrid.LastOnScreenRowIndex Then
                    DatabaseComparer.GetDbControls()(0).LIstaTabelle.PrimaryGrid.Rows(DatabaseComparer.GetDbControls()(1).LIstaTabelle.PrimaryGrid.LastOnScreenRowIndex).EnsureVisible()
                End If
                If DatabaseComparer.GetDbControls()(0).LIstaTabelle.PrimaryGrid.Rows.Count > DatabaseComparer.GetDbControls()(1).LIstaTabelle.PrimaryGrid.FirstOnScreenRowIndex Then
                    DatabaseComparer.GetDbControls()(0).LIstaTabelle.PrimaryGrid.Rows(DatabaseComparer.GetDbControls()(1).LIstaTabelle.PrimaryGrid.FirstOnScreenRowIndex).EnsureVisible()
                End If
            End If
        End If
        Flag_scroll_in_corso = False
    End Sub

    ''' <summary>
    ''' An MRU addition raised by either control is passed to both non-Nothing controls, so the two
    ''' recent lists get the same entry.
    ''' </summary>
    Private Sub AddMRU(ByVal s As String)
        If DatabaseComparer.GetDbControls()(0) IsNot Nothing Then
            DatabaseComparer.GetDbControls()(0).AddMRU(s)
        End If
        If DatabaseComparer.GetDbControls()(1) IsNot Nothing Then
            DatabaseComparer.GetDbControls()(1).AddMRU(s)
        End If
    End Sub

    ''' <summary>
    ''' Removals reach only controls whose Attivo is True, unlike AddMRU, which checks only for
    ''' Nothing.
    ''' </summary>
    Private Sub RemoveMRU(ByVal s As String)
        If DatabaseComparer.GetDbControls()(0).Attivo Then
            DatabaseComparer.GetDbControls()(0).RemoveMRU(s)
        End If
        If DatabaseComparer.GetDbControls()(1).Attivo Then
            DatabaseComparer.GetDbControls()(1).RemoveMRU(s)
        End If
    End Sub

#Region "Click dei pop menu delle tabelle"

    ''' <summary>
    ''' Su due liste
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DbControls_0_ListaTabelleMouseClickka(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Wrapper bound to control 0's ListaTabelle_MouseClickka; it adds the control index that
        ' the event does not carry.
        DbControls_X_ListaTabelleMouseClickka(0, e)
    End Sub


    Private Sub DbControls_1_ListaTabelleMouseClickka(ByVal e As System.Windows.Forms.MouseEventArgs)
        DbControls_X_ListaTabelleMouseClickka(1, e)
    End Sub

    ''' <summary>
    ''' Right-click on the table list opens its popup, only on the active side and only when the
    ''' control reports a valid table. Remove and rename are set enabled here; cloning is enabled
    ''' only when the other database has no table with the selected name, which keeps ClonaTable
    ''' from adding a table name that already exists in the other data set.
    ''' </summary>
    Public Sub DbControls_X_ListaTabelleMouseClickka(ByVal Index As Integer, e As System.Windows.Forms.MouseEventArgs)
        If (Index = DatabaseComparer.ActiveIndex) AndAlso DatabaseComparer.GetDbControls()(Index).TabellaValida() Then
            Dim index2 As Integer

            If Index = 0 Then
                index2 = 1
            Else
                index2 = 0
            End If

            ' UserModifyingRowFlag keeps the popup closed while a row is being edited.
            If e.Button = Windows.Forms.MouseButtons.Right AndAlso Not DatabaseComparer.GetDbControls()(Index).UserModifyingRowFlag Then  'mouse->destra

                DatabaseComparer.GetDbControls()(Index).ELVENOXdbRemoveTablePOP.Enabled = True
                DatabaseComparer.GetDbControls()(Index).ELVENOXdbRenameTablePOP.Enabled = True

                Dim TableName As String = DatabaseComparer.GetDbControls()(Index).NomeTabellaSelezionata

                If DatabaseComparer.GetDbControls()(Index).Attivo Then
                    DatabaseComparer.GetDbControls()(Index).ClonePOP.Enabled = Not DatabaseComparer.GetDbControls()(index2).ELVENODtbTableExists(TableName)
                Else
                    DatabaseComparer.GetDbControls()(Index).ClonePOP.Enabled = False
                End If

                ' e.Location is relative to the list, which is passed as the owner control, so the
                ' menu opens under the pointer.
                DatabaseComparer.GetDbControls()(Index).popmenuTableList.Show(DatabaseComparer.GetDbControls()(Index).LIstaTabelle, e.Location)

            End If


        End If
    End Sub

#End Region


#Region "Click dei popmenu delle 2 griglie dati"

    ''' <summary>
    ''' Cell, column-header and row-header clicks of either grid all go to
    ''' DbControls_X_TabellaMouseClickka with the control's index; the header cases are told apart
    ''' there by a row or column index of -1.
    ''' </summary>
    Private Sub DbControls_0_Tabella_CellMouseClickka(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)

        DbControls_X_TabellaMouseClickka(0, e)
    End Sub

    Private Sub DbControls_1_Tabella_CellMouseClickka(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)

        DbControls_X_TabellaMouseClickka(1, e)

    End Sub

    Private Sub DbControls_0_Tabella_ColumnHeaderMouseClickka(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)

        DbControls_X_TabellaMouseClickka(0, e)
    End Sub

    Private Sub DbControls_1_Tabella_ColumnHeaderMouseClickka(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)

        DbControls_X_TabellaMouseClickka(1, e)

    End Sub

    Private Sub DbControls_0_Tabella_RowHeaderMouseClickka(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)

        DbControls_X_TabellaMouseClickka(0, e)
    End Sub

    Private Sub DbControls_1_Tabella_RowHeaderMouseClickka(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)

        DbControls_X_TabellaMouseClickka(1, e)

    End Sub


#End Region


#Region " Generale "

    ''' <summary>
    ''' Clicking anywhere on an inactive control makes it active. ActiveIndex changes first so
    ''' UpdatePanelColors and the menu refresh work on the new side; clicking the already active
    ''' control does nothing.
    ''' </summary>
    Private Sub DbControls_0_Generale_Clickka()
        If DatabaseComparer.ActiveIndex <> 0 Then
            DatabaseComparer.ActiveIndex = 0
            DatabaseComparer.UpdatePanelColors()
            DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).AbilitaMenu()
            DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).AbilitaMenuTabella()
        End If
    End Sub

    Private Sub DbControls_1_Generale_Clickka()
        If DatabaseComparer.ActiveIndex <> 1 Then
            DatabaseComparer.ActiveIndex = 1
            DatabaseComparer.UpdatePanelColors()
            DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).AbilitaMenu()
            DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).AbilitaMenuTabella()

        End If
    End Sub
#End Region


#Region "TablePOPMenuEvents"

    ''' <summary>
    ''' servono per compatilbilità con la versione non degnetnalizzata
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DbControls_0_ListaTabelleClick()
        'Non fa nulla
    End Sub

    Private Sub DbControls_1_ListaTabelleClick()
        'Non fa nulla
    End Sub
#End Region


#Region "Eventi dal controllo gestione DB"

    ''' <summary>
    ''' Table loads, table additions, removals and renames, cell changes, selection changes and grid
    ''' scrolls of each control are forwarded with its fixed index to the shared DbControls_X_
    ''' handlers below.
    ''' </summary>
    Private Sub DbControls_0_TableLoaded()
        DbControls_X_TableLoaded(0)
    End Sub

    Private Sub DbControls_1_TableLoaded()
        DbControls_X_TableLoaded(1)
    End Sub

    ''' <summary>
    ''' Adding, removing and renaming a table all take the same refresh path that ClonaTable uses.
    ''' </summary>
    Private Sub DbControls_0_TableAdded()
        DbControls_X_TableAddedRemovedOrRenamedOrCloned(0)

    End Sub


    Private Sub DbControls_1_TableAdded()

        DbControls_X_TableAddedRemovedOrRenamedOrCloned(1)

    End Sub

    Private Sub DbControls_0_TableRemoved()

        DbControls_X_TableAddedRemovedOrRenamedOrCloned(0)


    End Sub

    Private Sub DbControls_1_TableRemoved()

        DbControls_X_TableAddedRemovedOrRenamedOrCloned(1)

    End Sub

    Private Sub DbControls_0_TableRenamed()

        DbControls_X_TableAddedRemovedOrRenamedOrCloned(0)


    End Sub


    Private Sub DbControls_1_TableRenamed()
        DbControls_X_TableAddedRemovedOrRenamedOrCloned(1)


    End Sub

    ' schema sempre valido, anche nel caso di tabella identica direttamente dopo apertura mdb
    Private Sub DbControls_0_TableCellChanged(ByVal e As Integer, ByVal o As Integer)
        DbControls_X_TableCellChanged(0, e, o)

    End Sub

    Private Sub DbControls_1_TableCellChanged(ByVal e As Integer, ByVal o As Integer)
        DbControls_X_TableCellChanged(1, e, o)

    End Sub

    ''' <summary>
    ''' Cella selezionata
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DbControls_0_TableSelectionChanged()


        DbControls_X_Tabella_SelectionChanged(0)

    End Sub

    ''' <summary>
    ''' Cella selezionata
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DbControls_1_TableSelectionChanged()
        DbControls_X_Tabella_SelectionChanged(1)

    End Sub

    ''' <summary>
    ''' Grid scroll of control 0; the shared handler aligns control 1 to it.
    ''' </summary>
    Private Sub DbControls_0_TableScroll()
        DbControls_X_TableScroll(0)
    End Sub

    ''' <summary>
    ''' Scroll
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DbControls_1_TableScroll()
        DbControls_X_TableScroll(1)
    End Sub

#End Region

#Region "Eventi e azioni conseguenti "

    ''' <summary>
    ''' Wired to TableSorted, FieldAdded, FieldRenamed, FieldRemoved, RecordAdded, RecordRemoved and
    ''' TableRowValidated of control 0; the method below handles control 1.
    ''' </summary>
    Public Sub DbControls_0_EvidenziaDifferenze()
        DbControls_X_EvidenziaDifferenze(0)
    End Sub

    Public Sub DbControls_1_EvidenziaDifferenze()
        DbControls_X_EvidenziaDifferenze(1)
    End Sub

    ''' <summary>
    ''' Cerca le differenze intra liste
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DbControls_X_EvidenziaDifferenze(ByVal index As Integer)
        ' Re-runs the comparison after a change on side index, using the other side as the
        ' counterpart.
        Dim index2 As Integer

        If index = 0 Then
            index2 = 1
        Else
            index2 = 0
        End If
        'si chiude tutto se non c'e selezione
        'comunque non fa molto senso c erchare le differanze se nojn c'e differenza tra gli indici delle due liste
        If DatabaseComparer.GetDbControls()(index).LIstaTabelle.PrimaryGrid.GetSelectedRows.Count > 0 Then

            ' Nothing happens without a selected row in this control's table list.
            Dim lista_index_C0 As Integer = DirectCast(DatabaseComparer.GetDbControls()(index).LIstaTabelle.PrimaryGrid.GetSelectedRows(0), DevComponents.DotNetBar.SuperGrid.GridRow).RowIndex

            ' With the other database open, CompareTables gets both sides' selected list rows and
            ' False as its third argument, while the table add, remove and rename paths pass True.
            ' Otherwise only this side's grids are refreshed through ShowDataGrids with the
            ' selected list row.
            If DatabaseComparer.GetDbControls()(index2).Attivo Then
                DatabaseComparer.CompareTables(DatabaseComparer.GetDbControls()(index).IndiceRigaSelezionataNellaGridDelleTabelle, DatabaseComparer.GetDbControls()(index2).IndiceRigaSelezionataNellaGridDelleTabelle, False)
            Else  'non occorre cercare le differenze se l altra db non c'è

                DatabaseComparer.ShowDataGrids(lista_index_C0)

            End If
        End If
    End Sub

    ''' <summary>
    ''' TableScroll_InCorso on the scrolled control blocks re-entry for that control while the other
    ''' one is aligned. The other control gets this grid's first displayed row and column, so both
    ''' show the same top-left cell when the other database is open.
    ''' </summary>
    Public Sub DbControls_X_TableScroll(ByVal index As Integer)
        If Not DatabaseComparer.GetDbControls()(index).TableScroll_InCorso Then
            DatabaseComparer.GetDbControls()(index).TableScroll_InCorso = True

            Dim index2 As Integer

            If index = 0 Then
                index2 = 1
            Else
                index2 = 0
            End If


            If DatabaseComparer.GetDbControls()(index2).Attivo Then


                DatabaseComparer.GetDbControls()(index2).AllineaTopLeftTabelle(DatabaseComparer.GetDbControls()(index).MyDataGrid.FirstDisplayedScrollingRowIndex, DatabaseComparer.GetDbControls()(index).MyDataGrid.FirstDisplayedScrollingColumnIndex)

            End If

            ' Cleared outside the Attivo test, so the flag is also released when the other side
            ' has no open database.
            DatabaseComparer.GetDbControls()(index).TableScroll_InCorso = False
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the current cell and the selected cells of grid index onto the other grid, matching
    ''' columns by name and rows by position, and updates the difference navigation state.
    ''' </summary>
    Public Sub DbControls_X_Tabella_SelectionChanged(ByVal index As Integer)

        Dim index_seconda_mappa_colori As Integer

        If index = 0 Then
            index_seconda_mappa_colori = 1
        Else
            index_seconda_mappa_colori = 0
        End If

        ' Both controls' ModificaSelezioneInCorso must be False to go on, and both are set True
        ' before touching the other grid: setting its CurrentCell and Selected raises its
        ' selection event, which then finds the flags set and returns instead of mirroring back.
        ' CloneSelectedArea sets the same flags to silence this handler while restoring positions.
        If DatabaseComparer.GetDbControls()(index).ModificaSelezioneInCorso = False And DatabaseComparer.GetDbControls()(index_seconda_mappa_colori).ModificaSelezioneInCorso = False Then
            DatabaseComparer.GetDbControls()(index).ModificaSelezioneInCorso = True
            DatabaseComparer.GetDbControls()(index_seconda_mappa_colori).ModificaSelezioneInCorso = True

            If DatabaseComparer.GetDbControls()(index_seconda_mappa_colori).Attivo Then

                ' Both table lists need a selected row. Each side's table name is read from its
                ' own list's TableName cell, so the two sides may be on different tables.
                If DatabaseComparer.GetDbControls()(index).LIstaTabelle.PrimaryGrid.SelectedRowCount > 0 And DatabaseComparer.GetDbControls()(index_seconda_mappa_colori).LIstaTabelle.PrimaryGrid.SelectedRowCount > 0 Then
                    Dim indice_selezionato As Integer = DirectCast(DatabaseComparer.GetDbControls()(index).LIstaTabelle.PrimaryGrid.GetSelectedRows(0), DevComponents.DotNetBar.SuperGrid.GridRow).RowIndex
                    Dim Stringa_riga_attiva_mostrata_in_lista As String = DatabaseComparer.GetTableName(DirectCast(DatabaseComparer.GetDbControls()(index).LIstaTabelle.PrimaryGrid.Rows(indice_selezionato), DevComponents.DotNetBar.SuperGrid.GridRow).Cells("TableName").Value.ToString)
                    Dim Tabella_attiva As System.Data.DataTable
                    Dim indice_selezionato_colori As Integer = DirectCast(DatabaseComparer.GetDbControls()(index_seconda_mappa_colori).LIstaTabelle.PrimaryGrid.GetSelectedRows(0), DevComponents.DotNetBar.SuperGrid.GridRow).RowIndex
                    Dim Stringa_riga_non_attiva_mostrata_in_lista As String = DatabaseComparer.GetTableName(DirectCast(DatabaseComparer.GetDbControls()(index_seconda_mappa_colori).LIstaTabelle.PrimaryGrid.Rows(indice_selezionato_colori), DevComponents.DotNetBar.SuperGrid.GridRow).Cells("TableName").Value.ToString)
                    Dim Tabella_non_attiva As System.Data.DataTable

                    Tabella_attiva = DatabaseComparer.GetDbControls()(index).MyDataSet.Tables(DatabaseComparer.GetTableName(Stringa_riga_attiva_mostrata_in_lista))
                    Tabella_non_attiva = DatabaseComparer.GetDbControls()(index_seconda_mappa_colori).MyDataSet.Tables(DatabaseComparer.GetTableName(Stringa_riga_non_attiva_mostrata_in_lista))

                    ' Without the other side's table in its data set, nothing is mirrored.
                    If (Tabella_non_attiva IsNot Nothing) Then

                        Dim numero_colonne_tabella_attiva As Integer

                        Try

                            numero_colonne_tabella_attiva = Tabella_attiva.Columns.Count

                            Dim numero_colonne_tabella_non_attiva As Integer = Tabella_non_attiva.Columns.Count

                            ' Maps each column of the active table to the position of the
                            ' same-named column in the other table, -1 when absent. Example:
                            ' active columns ID, Name, Price and other columns ID, Price give 0,
                            ' -1, 1.
                            Dim indici_colonne_tabella_non_attiva(numero_colonne_tabella_attiva - 1) As Integer

                            For c0 As Integer = 0 To numero_colonne_tabella_attiva - 1
                                indici_colonne_tabella_non_attiva(c0) = -1
                            Next

                            Dim c1 As Integer
                            For c0 = 0 To numero_colonne_tabella_attiva - 1
                                For c1 = 0 To numero_colonne_tabella_non_attiva - 1
                                    If (Tabella_attiva.Columns.Item(c0).ColumnName = Tabella_non_attiva.Columns.Item(c1).ColumnName) Then
                                        indici_colonne_tabella_non_attiva(c0) = c1
                                        Exit For
                                    End If
                                Next
                            Next

                            ' Without a current cell nothing is mirrored and CurrentRowIndex keeps
                            ' its previous value.
                            If DatabaseComparer.GetDbControls()(index).MyDataGrid.CurrentCell IsNot Nothing Then
                                Try


                                    Dim indice_riga_selezionata As Integer = DatabaseComparer.GetDbControls()(index).MyDataGrid.CurrentCell.RowIndex
                                    Dim indice_colonna_selezionata As Integer = DatabaseComparer.GetDbControls()(index).MyDataGrid.CurrentCell.ColumnIndex

                                    ' CurrentRowIndex holds the row of the current cell. The Up and
                                    ' Down arrow steps search the difference list relative to it.
                                    DatabaseComparer.CurrentRowIndex = indice_riga_selezionata
                                    ' The navigation buttons are updated only when the other side
                                    ' has a valid table and DatabaseComparer reports differences.
                                    If DatabaseComparer.GetDbControls()(index_seconda_mappa_colori).Attivo Then
                                        If DatabaseComparer.GetDbControls()(index_seconda_mappa_colori).TabellaValida() Then
                                            If DatabaseComparer.HasDifferences Then
                                                DatabaseComparer.UpdateNavigationButtons(index, indice_riga_selezionata)
                                            End If


                                        End If
                                    End If

                                    Try
                                        ' The other grid's current cell moves to the same row and
                                        ' the mapped column only when that column exists there and
                                        ' the row is within its rows. Example: with the map above,
                                        ' a current cell in Name maps to -1, so the other grid
                                        ' keeps its current cell.
                                        If indici_colonne_tabella_non_attiva(indice_colonna_selezionata) >= 0 AndAlso indici_colonne_tabella_non_attiva(indice_colonna_selezionata) < DatabaseComparer.GetDbControls()(index_seconda_mappa_colori).MyDataGrid.Columns.Count And indice_riga_selezionata < DatabaseComparer.GetDbControls()(index_seconda_mappa_colori).MyDataGrid.Rows.Count Then
                                            DatabaseComparer.GetDbControls()(index_seconda_mappa_colori).MyDataGrid.CurrentCell = DatabaseComparer.GetDbControls()(index_seconda_mappa_colori).MyDataGrid.Item(indici_colonne_tabella_non_attiva(indice_colonna_selezionata), indice_riga_selezionata)
                                        End If
                                    Catch ex As Exception

                                    End Try

                                    Try


                                        Dim cellamemo As DataGridViewCell
                                        ' Each selected cell is mirrored with the same bounds
                                        ' checks; cells without a matching column are skipped, and
                                        ' a failure on one cell is swallowed so the loop continues
                                        ' with the next.
                                        For Each cellamemo In DatabaseComparer.GetDbControls()(index).MyDataGrid.SelectedCells
                                            Dim c0 As Integer = cellamemo.ColumnIndex
                                            Dim r0 As Integer = cellamemo.RowIndex
                                            Try
                                                If indici_colonne_tabella_non_attiva(c0) >= 0 AndAlso indici_colonne_tabella_non_attiva(c0) < DatabaseComparer.GetDbControls()(index_seconda_mappa_colori).MyDataGrid.Columns.Count And r0 < DatabaseComparer.GetDbControls()(index_seconda_mappa_colori).MyDataGrid.Rows.Count Then
                                                    DatabaseComparer.GetDbControls()(index_seconda_mappa_colori).MyDataGrid.Item(indici_colonne_tabella_non_attiva(c0), r0).Selected = True
                                                End If
                                            Catch ex As Exception

                                            End Try


                                        Next
                                    Catch ex As Exception


                                    End Try
                                Catch ex As Exception
                                End Try
                            End If


                        Catch ex As Exception

                        End Try

                    End If
                End If
            End If

            ' Released for both sides even when nothing was mirrored.
            DatabaseComparer.GetDbControls()(index).ModificaSelezioneInCorso = False
            DatabaseComparer.GetDbControls()(index_seconda_mappa_colori).ModificaSelezioneInCorso = False
        End If
    End Sub


    ''' <summary>
    ''' Shared refresh after a table is added, removed, renamed or cloned on side Index: the table
    ''' list is rebuilt with the grid font, menus and layout are refreshed, and RefreshTables runs
    ''' when the other side is open. A table is then loaded programmatically and both sides are
    ''' compared with True as the third argument.
    ''' </summary>
    Public Sub DbControls_X_TableAddedRemovedOrRenamedOrCloned(ByVal Index As Integer)
        DatabaseComparer.GetDbControls()(Index).OtherChanges = True
        DatabaseComparer.GetDbControls()(Index).AggiornaListaTabelle(DatabaseComparer.GetGridFont())
        DatabaseComparer.GetDbControls()(Index).AbilitaMenu()
        DatabaseComparer.GetDbControls()(Index).AbilitaMenuTabella()
        DatabaseComparer.ResizeDbControls()

        Dim Index2 As Integer

        If Index = 0 Then
            Index2 = 1
        Else
            Index2 = 0
        End If

        If DatabaseComparer.GetDbControls()(Index2).Attivo Then
            DatabaseComparer.RefreshTables()

        End If


        ' An empty table list ends the method here, with no table loaded and no comparison.
        If DatabaseComparer.GetDbControls()(Index).LIstaTabelle.PrimaryGrid.Rows.Count > 0 Then
            ' Row to load: the other side's selected list row when it fits this list, else 0.
            ' Example: the other side is on row 5 and this list has 3 rows; 3 > 5 fails, so row 0
            ' is loaded.
            Dim newdata1 As Integer = 0

            If DatabaseComparer.GetDbControls()(Index2).Attivo Then
                If DatabaseComparer.GetDbControls()(Index2).IndiceRigaSelezionataNellaGridDelleTabelle >= 0 And DatabaseComparer.GetDbControls()(Index).LIstaTabelle.PrimaryGrid.Rows.Count > DatabaseComparer.GetDbControls()(Index2).IndiceRigaSelezionataNellaGridDelleTabelle Then
                    newdata1 = DatabaseComparer.GetDbControls()(Index2).IndiceRigaSelezionataNellaGridDelleTabelle
                End If
            End If

            DatabaseComparer.GetDbControls()(Index).EseguiCaricamentoTabella_Programmatico(newdata1, False, True)
            ' If both sides now point at the same list row, the other side reloads that row too,
            ' so its grid matches the reloaded table.
            If DatabaseComparer.GetDbControls()(Index2).Attivo Then
                If DatabaseComparer.GetDbControls()(Index2).IndiceRigaSelezionataNellaGridDelleTabelle = DatabaseComparer.GetDbControls()(Index).IndiceRigaSelezionataNellaGridDelleTabelle Then
                    DatabaseComparer.GetDbControls()(Index2).EseguiCaricamentoTabella_Programmatico(newdata1, False, True)

                End If
            End If

            DatabaseComparer.GetDbControls()(Index).AbilitaMenuTabella()

            DatabaseComparer.CompareTables(DatabaseComparer.GetDbControls()(Index).IndiceRigaSelezionataNellaGridDelleTabelle, DatabaseComparer.GetDbControls()(Index2).IndiceRigaSelezionataNellaGridDelleTabelle, True)

        End If


    End Sub


    ''' <summary>
    ''' Follows a table load on side index by loading the same list row on the other side and
    ''' comparing. Loads during a database opening are ignored, and IsBusy blocks the nested
    ''' TableLoaded that the programmatic load on the other side may raise.
    ''' </summary>
    Public Sub DbControls_X_TableLoaded(ByVal index As Integer)
        If Not DatabaseComparer.GetDbControls()(index).AperturaDatabase_in_corso AndAlso DatabaseComparer.IsBusy = False Then
            'Da fare solo se apro la lista dalla lista
            DatabaseComparer.IsBusy = True

            Dim index2 As Integer

            If index = 0 Then
                index2 = 1
            Else
                index2 = 0
            End If

            DatabaseComparer.GetDbControls()(index).AbilitaMenuTabella()

            If DatabaseComparer.GetDbControls()(index2).Attivo Then

                ' The other list is scrolled to this list's first on-screen row and repainted
                ' before its table is reloaded.
                DatabaseComparer.GetDbControls()(index2).LIstaTabelle.PrimaryGrid.Rows(DatabaseComparer.GetDbControls()(index).LIstaTabelle.PrimaryGrid.FirstOnScreenRowIndex).EnsureVisible()

                DatabaseComparer.GetDbControls()(index2).LIstaTabelle.Refresh()

                ' Reload and compare only when the two lists point at different rows; equal rows
                ' need no work.
                If DatabaseComparer.GetDbControls()(index2).IndiceRigaSelezionataNellaGridDelleTabelle <> DatabaseComparer.GetDbControls()(index).IndiceRigaSelezionataNellaGridDelleTabelle Then

                    DatabaseComparer.GetDbControls()(index2).EseguiCaricamentoTabella_Programmatico(DatabaseComparer.GetDbControls()(index).IndiceRigaSelezionataNellaGridDelleTabelle, False, True)

                    DatabaseComparer.CompareTables(DatabaseComparer.GetDbControls()(index).IndiceRigaSelezionataNellaGridDelleTabelle, DatabaseComparer.GetDbControls()(index2).IndiceRigaSelezionataNellaGridDelleTabelle, False)

                End If

            End If

            DatabaseComparer.IsBusy = False

        End If
    End Sub

    ''' <summary>
    ''' Recompares the current table after a cell edit on side Index; Rec is the edited row and
    ''' negative values are ignored. The work runs only when the other side is open with a visible
    ''' grid and both table lists have the same row selected.
    ''' </summary>
    Public Sub DbControls_X_TableCellChanged(ByVal Index As Integer, ByVal Rec As Integer, ByVal Fil As Integer)
        If Rec >= 0 Then

            ' Name of the table selected on side Index; both data sets are looked up with this
            ' same name below.
            Dim ts1 As String = DatabaseComparer.GetTableName(DatabaseComparer.GetDbControls()(Index).NomeTabellaSelezionata)

            Dim Index2 As Integer

            If Index = 0 Then
                Index2 = 1
            Else
                Index2 = 0
            End If

            If DatabaseComparer.GetDbControls()(Index2).Attivo And DatabaseComparer.GetDbControls()(Index2).MyDataGrid.Visible AndAlso DatabaseComparer.GetDbControls()(Index).LIstaTabelle.PrimaryGrid.GetSelectedRows.Count > 0 And DatabaseComparer.GetDbControls()(Index2).LIstaTabelle.PrimaryGrid.GetSelectedRows.Count > 0 Then
                If DirectCast(DatabaseComparer.GetDbControls()(Index).LIstaTabelle.PrimaryGrid.GetSelectedRows(0), DevComponents.DotNetBar.SuperGrid.GridRow).RowIndex = DirectCast(DatabaseComparer.GetDbControls()(Index2).LIstaTabelle.PrimaryGrid.GetSelectedRows(0), DevComponents.DotNetBar.SuperGrid.GridRow).RowIndex Then

                    ' Both tables are passed to CleanUpDatatable before the diff buffers are
                    ' rebuilt.
                    Dim Tabella0 As DataTable = DatabaseComparer.GetDbControls()(0).MyDataSet.Tables(ts1)
                    DataSetUtilitiesModule.CleanUpDatatable(Tabella0, False)
                    Tabella0 = DatabaseComparer.GetDbControls()(1).MyDataSet.Tables(ts1)
                    DataSetUtilitiesModule.CleanUpDatatable(Tabella0, False)

                    ' DiffBuffer gets one Int16 per cell, with upper bounds rows-1 and columns-1.
                    ' Example: 10 rows and 4 columns give New Int16(9, 3), 40 entries; a table
                    ' with no rows gives an upper bound of -1 and an empty buffer.
                    DatabaseComparer.GetDbControls()(0).DiffBuffer = New Int16(DatabaseComparer.GetDbControls()(0).MyDataSet.Tables(ts1).Rows.Count - 1, DatabaseComparer.GetDbControls()(0).MyDataSet.Tables(ts1).Columns.Count - 1) {}

                    DatabaseComparer.GetDbControls()(1).DiffBuffer = New Int16(DatabaseComparer.GetDbControls()(1).MyDataSet.Tables(ts1).Rows.Count - 1, DatabaseComparer.GetDbControls()(1).MyDataSet.Tables(ts1).Columns.Count - 1) {}

                    ' Order: buffers sized, DiffTables on the two tables, progress bar prepared,
                    ' ApplyDiffColors on both tables with their row and column counts, and
                    ' DetectChanges last with the selected list row.
                    DatabaseComparer.DiffTables(DatabaseComparer.GetDbControls()(Index).IndiceRigaSelezionataNellaGridDelleTabelle, DatabaseComparer.GetDbControls()(0).MyDataSet.Tables(ts1), DatabaseComparer.GetDbControls()(1).MyDataSet.Tables(ts1))

                    ' The bar maximum is the larger of the two row counts, e.g. 120 and 95 rows
                    ' give 120; Refresh paints the bar before the work that follows.
                    ProgressBarCompare.Maximum = Utilities.CommonHelpers.Max(DatabaseComparer.GetDbControls()(0).MyDataSet.Tables(ts1).Rows.Count, DatabaseComparer.GetDbControls()(1).MyDataSet.Tables(ts1).Rows.Count)
                    ProgressBarCompare.Value = 0
                    ProgressBarCompare.Visible = True
                    ProgressBarCompare.Refresh()


                    DatabaseComparer.ApplyDiffColors(DatabaseComparer.GetDbControls()(0).MyDataSet.Tables(ts1), DatabaseComparer.GetDbControls()(1).MyDataSet.Tables(ts1), DatabaseComparer.GetDbControls()(0).MyDataSet.Tables(ts1).Rows.Count, DatabaseComparer.GetDbControls()(1).MyDataSet.Tables(ts1).Rows.Count, DatabaseComparer.GetDbControls()(0).MyDataSet.Tables(ts1).Columns.Count, DatabaseComparer.GetDbControls()(1).MyDataSet.Tables(ts1).Columns.Count)


                    DatabaseComparer.DetectChanges(DirectCast(DatabaseComparer.GetDbControls()(Index).LIstaTabelle.PrimaryGrid.GetSelectedRows(0), DevComponents.DotNetBar.SuperGrid.GridRow).RowIndex)

                End If
            End If
            ' Hidden on every path with a non-negative row, including when the comparison was
            ' skipped.
            ProgressBarCompare.Visible = False

        End If
    End Sub

#End Region

#Region "Inizializzazioni"

    ''' <summary>
    ''' Inizializzazioni
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Inizializzazioni()

        ' Control 0 starts in the single view and control 1 in the split view.
        DatabaseComparer.SingleViewIndex = 0
        DatabaseComparer.SplitViewIndex = 1


        My.Settings.Upgrade()
        'Sottoclasse di LandaVik.ECTSettings
        DatabaseComparer.GeneralSettings = New ECTGPSettings(System.Environment.SpecialFolder.ApplicationData, My.Application.Info.AssemblyName)

        ' incasto il server
        If ECTDbClassLibrary.ECTDatabaseServerCode.SearchForDatabaseServerAndSetALocalOneIfMissing(True, False, DatabaseComparer.RemoteDeviceManagerStarter, DatabaseComparer.RemoteDeviceManager) = False Then
            End
        End If

        ' When the server search above returns False, End stops the process, so the agent, the
        ' controls and all handlers below are set up only after that search succeeds.
        ECT32AgentLibrary.Inizializzazione32AgentRemoting(DatabaseComparer.Remotable32AgentStarter, DatabaseComparer.Remotable32Agent)
        DatabaseComparer.DevicesXml = New ECTDbClassLibrary.JalvaNo
        ' The control array is bound to this form; the two AddGallaDor calls give it the indexes 0
        ' and 1 that every handler in this form uses.
        DatabaseComparer.SetDbControls(New GallaDorArray(Me))

        'array di db sempre (comunque) da due elementi
        DatabaseComparer.GetDbControls().AddGallaDor()
        DatabaseComparer.GetDbControls().AddGallaDor()

        ' Both controls start hidden.
        DatabaseComparer.GetDbControls()(0).Visible = False
        DatabaseComparer.GetDbControls()(1).Visible = False


        ' Control 0 starts as the one shown alone.
        DatabaseComparer.GetDbControls()(0).SonoSolo = True
        DatabaseComparer.GetDbControls()(1).SonoSolo = False

        'handler degli eventi generati dai controlli db
        AddHandler DatabaseComparer.GetDbControls()(0).AddMRU_Event, AddressOf AddMRU
        AddHandler DatabaseComparer.GetDbControls()(1).AddMRU_Event, AddressOf AddMRU

        AddHandler DatabaseComparer.GetDbControls()(0).RemoveMRU_Event, AddressOf RemoveMRU
        AddHandler DatabaseComparer.GetDbControls()(1).RemoveMRU_Event, AddressOf RemoveMRU

        ' Each 0/1 wrapper fixes the control index for a shared handler; events whose handlers
        ' take their own arguments are wired straight to DatabaseComparer or to form methods
        ' further down.
        AddHandler DatabaseComparer.GetDbControls()(0).ListaTabelle_MouseClickka, AddressOf DbControls_0_ListaTabelleMouseClickka
        AddHandler DatabaseComparer.GetDbControls()(1).ListaTabelle_MouseClickka, AddressOf DbControls_1_ListaTabelleMouseClickka

        ' Scrolling list 0 runs the handler that aligns list 1, and scrolling list 1 runs the one
        ' that aligns list 0.
        AddHandler DatabaseComparer.GetDbControls()(0).ListaTabelle_Scrolla, AddressOf DbControls_X_ListaTabelleScrolla
        AddHandler DatabaseComparer.GetDbControls()(1).ListaTabelle_Scrolla, AddressOf DbControls_X_ListaTabelleScrolla1

        AddHandler DatabaseComparer.GetDbControls()(0).ListaTabelle_Clickka, AddressOf DbControls_0_ListaTabelleClick
        AddHandler DatabaseComparer.GetDbControls()(1).ListaTabelle_Clickka, AddressOf DbControls_1_ListaTabelleClick

#Region "eventi  relativi alla selezione della tabella"

        AddHandler DatabaseComparer.GetDbControls()(0).Tabella_CellMouseClickka, AddressOf DbControls_0_Tabella_CellMouseClickka
        AddHandler DatabaseComparer.GetDbControls()(1).Tabella_CellMouseClickka, AddressOf DbControls_1_Tabella_CellMouseClickka

        AddHandler DatabaseComparer.GetDbControls()(0).Tabella_ColumnHeaderMouseClickka, AddressOf DbControls_0_Tabella_ColumnHeaderMouseClickka
        AddHandler DatabaseComparer.GetDbControls()(1).Tabella_ColumnHeaderMouseClickka, AddressOf DbControls_1_Tabella_ColumnHeaderMouseClickka

        AddHandler DatabaseComparer.GetDbControls()(0).Tabella_RowHeaderMouseClickka, AddressOf DbControls_0_Tabella_RowHeaderMouseClickka
        AddHandler DatabaseComparer.GetDbControls()(1).Tabella_RowHeaderMouseClickka, AddressOf DbControls_1_Tabella_RowHeaderMouseClickka


        AddHandler DatabaseComparer.GetDbControls()(0).Generale_Clickka, AddressOf DbControls_0_Generale_Clickka
        AddHandler DatabaseComparer.GetDbControls()(1).Generale_Clickka, AddressOf DbControls_1_Generale_Clickka

        AddHandler DatabaseComparer.GetDbControls()(0).TableAdded, AddressOf DbControls_0_TableAdded
        AddHandler DatabaseComparer.GetDbControls()(1).TableAdded, AddressOf DbControls_1_TableAdded

        AddHandler DatabaseComparer.GetDbControls()(0).TableLoaded, AddressOf DbControls_0_TableLoaded
        AddHandler DatabaseComparer.GetDbControls()(1).TableLoaded, AddressOf DbControls_1_TableLoaded

        AddHandler DatabaseComparer.GetDbControls()(0).TableCellChanged, AddressOf DbControls_0_TableCellChanged
        AddHandler DatabaseComparer.GetDbControls()(1).TableCellChanged, AddressOf DbControls_1_TableCellChanged

        AddHandler DatabaseComparer.GetDbControls()(0).TableSelectionChanged, AddressOf DbControls_0_TableSelectionChanged
        AddHandler DatabaseComparer.GetDbControls()(1).TableSelectionChanged, AddressOf DbControls_1_TableSelectionChanged


        AddHandler DatabaseComparer.GetDbControls()(0).TableScroll, AddressOf DbControls_0_TableScroll
        AddHandler DatabaseComparer.GetDbControls()(1).TableScroll, AddressOf DbControls_1_TableScroll

#End Region

#Region "reazioni ad eventi"

        ' Sorting, field changes, record changes and row validation all re-run the comparison
        ' through DbControls_X_EvidenziaDifferenze.
        AddHandler DatabaseComparer.GetDbControls()(0).TableSorted, AddressOf DbControls_0_EvidenziaDifferenze
        AddHandler DatabaseComparer.GetDbControls()(1).TableSorted, AddressOf DbControls_1_EvidenziaDifferenze


        AddHandler DatabaseComparer.GetDbControls()(0).FieldAdded, AddressOf DbControls_0_EvidenziaDifferenze
        AddHandler DatabaseComparer.GetDbControls()(1).FieldAdded, AddressOf DbControls_1_EvidenziaDifferenze

        AddHandler DatabaseComparer.GetDbControls()(0).FieldRenamed, AddressOf DbControls_0_EvidenziaDifferenze
        AddHandler DatabaseComparer.GetDbControls()(1).FieldRenamed, AddressOf DbControls_1_EvidenziaDifferenze

        AddHandler DatabaseComparer.GetDbControls()(0).FieldRemoved, AddressOf DbControls_0_EvidenziaDifferenze
        AddHandler DatabaseComparer.GetDbControls()(1).FieldRemoved, AddressOf DbControls_1_EvidenziaDifferenze

        AddHandler DatabaseComparer.GetDbControls()(0).RecordAdded, AddressOf DbControls_0_EvidenziaDifferenze
        AddHandler DatabaseComparer.GetDbControls()(1).RecordAdded, AddressOf DbControls_1_EvidenziaDifferenze

        AddHandler DatabaseComparer.GetDbControls()(0).RecordRemoved, AddressOf DbControls_0_EvidenziaDifferenze
        AddHandler DatabaseComparer.GetDbControls()(1).RecordRemoved, AddressOf DbControls_1_EvidenziaDifferenze

        AddHandler DatabaseComparer.GetDbControls()(0).TableRemoved, AddressOf DbControls_0_TableRemoved
        AddHandler DatabaseComparer.GetDbControls()(1).TableRemoved, AddressOf DbControls_1_TableRemoved

        AddHandler DatabaseComparer.GetDbControls()(0).TableRenamed, AddressOf DbControls_0_TableRenamed
        AddHandler DatabaseComparer.GetDbControls()(1).TableRenamed, AddressOf DbControls_1_TableRenamed

        AddHandler DatabaseComparer.GetDbControls()(0).TableRowValidated, AddressOf DbControls_0_EvidenziaDifferenze
        AddHandler DatabaseComparer.GetDbControls()(1).TableRowValidated, AddressOf DbControls_1_EvidenziaDifferenze

#End Region


        ' Splitter moves of either control are copied to the other.
        AddHandler DatabaseComparer.GetDbControls()(0).MainSplit_SplitterMoved_export, AddressOf DbControls_0_MainSplit_SplitterMoved_import
        AddHandler DatabaseComparer.GetDbControls()(1).MainSplit_SplitterMoved_export, AddressOf DbControls_1_MainSplit_SplitterMoved_import

        AddHandler DatabaseComparer.GetDbControls()(0).SettaIndexAttivo_Event, AddressOf DatabaseComparer.SetActiveIndex
        AddHandler DatabaseComparer.GetDbControls()(1).SettaIndexAttivo_Event, AddressOf DatabaseComparer.SetActiveIndex


        AddHandler DatabaseComparer.GetDbControls()(0).SettaColoriIndexAttivo_Event, AddressOf DatabaseComparer.UpdatePanelColors
        AddHandler DatabaseComparer.GetDbControls()(1).SettaColoriIndexAttivo_Event, AddressOf DatabaseComparer.UpdatePanelColors


        AddHandler DatabaseComparer.GetDbControls()(0).EvidenziaDifferenzeTabella_event, AddressOf DatabaseComparer.CompareSelectedTable
        AddHandler DatabaseComparer.GetDbControls()(1).EvidenziaDifferenzeTabella_event, AddressOf DatabaseComparer.CompareSelectedTable


        AddHandler DatabaseComparer.GetDbControls()(0).OperazioniDiCaricamento_event, AddressOf DatabaseComparer.ActivateDatabase
        AddHandler DatabaseComparer.GetDbControls()(1).OperazioniDiCaricamento_event, AddressOf DatabaseComparer.ActivateDatabase

        ' Clone requests from either popup go to ClonaTable and CloneSelectedArea, which receive
        ' the index through their parameters.
        AddHandler DatabaseComparer.GetDbControls()(0).ClonePOP_event, AddressOf ClonaTable
        AddHandler DatabaseComparer.GetDbControls()(1).ClonePOP_event, AddressOf ClonaTable

        AddHandler DatabaseComparer.GetDbControls()(0).CloneSelectedAreaPOP_event, AddressOf CloneSelectedArea
        AddHandler DatabaseComparer.GetDbControls()(1).CloneSelectedAreaPOP_event, AddressOf CloneSelectedArea

        AddHandler DatabaseComparer.GetDbControls()(0).MostraTabelleDiverseInLista_event, AddressOf DatabaseComparer.RefreshTables
        AddHandler DatabaseComparer.GetDbControls()(1).MostraTabelleDiverseInLista_event, AddressOf DatabaseComparer.RefreshTables


        ' Adding the controls to PannelloContenitore puts them on the form; their layout comes
        ' from ResizeDbControls.
        PannelloContenitore.Controls.Add(DatabaseComparer.GetDbControls()(0))
        PannelloContenitore.Controls.Add(DatabaseComparer.GetDbControls()(1))


        DatabaseComparer.HighlightColor = Color.Moccasin

        ' One command-line argument opens one database, two arguments open both; any other count
        ' opens none.
        If My.Application.CommandLineArgs.Count = 1 Then
            DatabaseComparer.OpenDatabase(My.Application.CommandLineArgs(0))
        ElseIf My.Application.CommandLineArgs.Count = 2 Then
            DatabaseComparer.OpenDatabase(My.Application.CommandLineArgs(0))
            DatabaseComparer.OpenDatabase(My.Application.CommandLineArgs(1))
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Builds and shows the grid popup for a right-click on side Index, which must be the active
    ''' side. SelectedColumn and SelectedRow are reset to -1 on every click, left clicks included,
    ''' and set again only for a header click, so popup commands see a whole column, a whole row or
    ''' neither.
    ''' </summary>
    Private Sub DbControls_X_TabellaMouseClickka(ByVal Index As Integer, ByVal e As DataGridViewCellMouseEventArgs)
        DatabaseComparer.GetDbControls()(Index).SelectedColumn = -1
        DatabaseComparer.GetDbControls()(Index).SelectedRow = -1

        Dim index2 As Integer

        If Index = 0 Then
            index2 = 1
        Else
            index2 = 0
        End If

        Dim IndC As Integer = e.ColumnIndex
        Dim IndR As Integer = e.RowIndex

        If e.Button = Windows.Forms.MouseButtons.Right AndAlso Not DatabaseComparer.GetDbControls()(Index).UserModifyingRowFlag Then  'mouse->destra

            If (Index = DatabaseComparer.ActiveIndex) Then
                Dim colonna_singola As Boolean = False
                Dim riga_singola As Boolean = False
                Dim zona_singola As Boolean = False

                ' No popup for a table without columns, or for a click on the top-left corner
                ' cell, where both indexes are -1.
                If DatabaseComparer.GetDbControls()(Index).MyDataSet.Tables(DatabaseComparer.GetDbControls()(Index).NomeTabellaSelezionata).Columns.Count = 0 Or (IndC = -1 And IndR = -1) Then
                    Exit Sub
                End If
                'se tutta una colonna selezionata
                If IndR = -1 Then
                    ' A row of -1 means a column header, a column of -1 a row header, and anything
                    ' else a cell in the data area.
                    colonna_singola = True
                    riga_singola = False
                    zona_singola = False

                    DatabaseComparer.GetDbControls()(Index).SelectedColumn = IndC

                    'se tutta una riga selezionata
                ElseIf IndC = -1 Then
                    colonna_singola = False
                    riga_singola = True
                    zona_singola = False

                    DatabaseComparer.GetDbControls()(Index).SelectedRow = IndR
                Else
                    colonna_singola = False
                    riga_singola = False
                    zona_singola = True
                End If


                'abilita e visualizza pop menu prima parte (alterazione tabella e colonna)
                DatabaseComparer.GetDbControls()(Index).ELVENOXdbMainMenuRemoveFieldMenu.Enabled = DatabaseComparer.GetDbControls()(Index).MyDataSet.Tables(DatabaseComparer.GetDbControls()(Index).NomeTabellaSelezionata).Columns.Count > 2 And OneMenu.Checked = True And DatabaseComparer.GetDbControls()(Index).MyDataSet.Tables(DatabaseComparer.GetDbControls()(Index).NomeTabellaSelezionata).Rows.Count > 0
                ' Field removal needs more than two columns and mode 1; the main menu entry also
                ' needs at least one row. Example: 3 columns in mode 1 enable it, 2 columns do
                ' not.
                DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPRemoveField.Enabled = DatabaseComparer.GetDbControls()(Index).MyDataSet.Tables(DatabaseComparer.GetDbControls()(Index).NomeTabellaSelezionata).Columns.Count > 2 And OneMenu.Checked = True
                DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPRemoveField.Visible = colonna_singola

                ' Renaming is offered only in mode 1; in the popup, remove and rename appear only
                ' for a column-header click.
                DatabaseComparer.GetDbControls()(Index).ELVENOXdbMainMenuRenameFieldMenu.Enabled = OneMenu.Checked
                DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPRenameField.Enabled = OneMenu.Checked
                DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPRenameField.Visible = colonna_singola

                ' Record removal needs rows in the table and whole rows selected in the grid, and
                ' appears only for a row-header click; its separator follows its visibility.
                DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPRemoveRecord.Enabled = DatabaseComparer.GetDbControls()(Index).MyDataSet.Tables(DatabaseComparer.GetDbControls()(Index).NomeTabellaSelezionata).Rows.Count > 0 And DatabaseComparer.GetDbControls()(Index).MyDataGrid.SelectedRows.Count > 0
                DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPRemoveRecord.Visible = riga_singola
                DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPRemoveRecord_Separator.Visible = DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPRemoveRecord.Visible

                ' Table-size cloning stays hidden and disabled; area cloning is hidden here and
                ' shown again below only when the other side has a valid table.
                DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPCloneTableSize.Enabled = False
                DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPCloneTableSize.Visible = False

                DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPCloneSelectedArea.Enabled = False
                DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPCloneSelectedArea.Visible = False


                ' Sorting by the selected columns is offered only for a click in the data area.
                DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPSortBySelectedAreaColumns.Enabled = zona_singola
                DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPSortBySelectedAreaColumns.Visible = zona_singola

                ' Area cloning is reconsidered only when the other side is open with a valid
                ' table; otherwise it stays hidden from the reset above.
                If DatabaseComparer.GetDbControls()(index2).Attivo AndAlso DatabaseComparer.GetDbControls()(index2).TabellaValida() Then
                    Dim indici_selezioni(1) As DataSet

                    Dim d0 As Integer = -1


                    'seleziona il primo record della lista se non ce n'è selezionato uno e se esiste
                    If DatabaseComparer.GetDbControls()(0).LIstaTabelle.PrimaryGrid.GetSelectedRows.Count = 0 AndAlso DatabaseComparer.GetDbControls()(0).LIstaTabelle.PrimaryGrid.Rows.Count > 0 Then
                        DatabaseComparer.GetDbControls()(0).LIstaTabelle.PrimaryGrid.Select(DirectCast(DatabaseComparer.GetDbControls()(0).LIstaTabelle.PrimaryGrid.Rows(0), DevComponents.DotNetBar.SuperGrid.GridContainer))
                    End If

                    If DatabaseComparer.GetDbControls()(0).LIstaTabelle.PrimaryGrid.GetSelectedRows.Count > 0 Then
                        d0 = DirectCast((DatabaseComparer.GetDbControls()(0).LIstaTabelle.PrimaryGrid.GetSelectedRows(0)), DevComponents.DotNetBar.SuperGrid.GridRow).RowIndex
                    End If

                    Dim TableToClonedName As String = DatabaseComparer.GetTableName(CStr(DirectCast(DatabaseComparer.GetDbControls()(0).LIstaTabelle.PrimaryGrid.Rows(d0), DevComponents.DotNetBar.SuperGrid.GridRow).Cells("TableName").Value))

                    indici_selezioni(0) = New DataSet
                    indici_selezioni(1) = New DataSet

                    indici_selezioni(0) = DatabaseComparer.GetDbControls()(0).MyDataSet
                    indici_selezioni(1) = DatabaseComparer.GetDbControls()(1).MyDataSet

                    ' Cloning the area is enabled only when every cell selected on this grid
                    ' lies within the other grid's rows.
                    Dim CanShow As Boolean = True
                    If CanShow Then
                        ' Example: the other grid has 20 rows, so its last index is 19, and a
                        ' selected cell on row 25 sets CanShow to False.
                        For Each c1 As DataGridViewCell In DatabaseComparer.GetDbControls()(Index).MyDataGrid.SelectedCells
                            If c1.RowIndex > DatabaseComparer.GetDbControls()(index2).MyDataGrid.Rows.Count - 1 Then
                                CanShow = False
                                Exit For
                            End If
                        Next
                    End If


                    DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPCloneSelectedArea.Enabled = CanShow
                    ' Area cloning shows for row-header and data-area clicks but not for
                    ' column-header clicks.
                    DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPCloneSelectedArea.Visible = (zona_singola = True) Or (riga_singola = True)

                End If

                ' Each separator is shown only when an entry it sits beside is visible.
                DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPSelectedArea_Separator.Visible = DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPCloneSelectedArea.Visible Or DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPSortBySelectedAreaColumns.Visible
                DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPCloneTableSize_Separator.Visible = DatabaseComparer.GetDbControls()(Index).ELVENOXdbPOPCloneTableSize.Visible

                ' Control.MousePosition is in screen coordinates, which Show(Point) expects,
                ' unlike the list popup, which is placed relative to its control.
                Dim p As Point = System.Windows.Forms.Control.MousePosition
                ' Show the grid's context menu.
                DatabaseComparer.GetDbControls()(Index).popmenuGrid.Show(p)
            End If


        End If
    End Sub

    ''' <summary>
    ''' Mostra info su BelnoNor
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Dim f1 As New IxneLor.AboutBox(My.Application.Info)
        f1.ShowDialog()
    End Sub


    ''' <summary>
    ''' Set splitter dimension in XdbEditorControl0
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DbControls_0_MainSplit_SplitterMoved_import(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs)
        ' Copies control 0's splitter distance to control 1. If that raises control 1's
        ' SplitterMoved, the reverse handler copies back the same value, so the pair settles.
        DatabaseComparer.GetDbControls()(1).MainSplit.SplitterDistance = DatabaseComparer.GetDbControls()(0).MainSplit.SplitterDistance
    End Sub

    ''' <summary>
    ''' Set splitter dimension in XdbEditorControl1
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DbControls_1_MainSplit_SplitterMoved_import(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs)
        DatabaseComparer.GetDbControls()(0).MainSplit.SplitterDistance = DatabaseComparer.GetDbControls()(1).MainSplit.SplitterDistance
    End Sub


#Region "Shows excluded fields"

    ''' <summary>
    ''' Called through the Lista dialog's OkNewList event with the edited text.
    ''' </summary>
    Public Sub OkNewList(ByVal stringa As String)
        SalvaListaCStr = stringa
    End Sub

    ''' <summary>
    ''' Shows excluded fields
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ListOfExcludedFieldsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListOfExcludedFieldsToolStripMenuItem.Click
        ' The current exclusions are loaded into a new list and joined with line breaks, one field
        ' per line, for the editor. Example: A, B, C become A, newline, B, newline, C, with no
        ' trailing break.
        Dim ListOfExcludedFields As New List(Of String)
        DatabaseComparer.LoadExcludedColumns(ListOfExcludedFields)

        Dim values As String = ""

        If (ListOfExcludedFields IsNot Nothing) AndAlso ListOfExcludedFields.Count > 0 Then

            For index As Integer = 0 To ListOfExcludedFields.Count - 1
                If index > 0 Then
                    values &= vbNewLine & ListOfExcludedFields.Item(index)
                Else
                    values &= ListOfExcludedFields.Item(index)
                End If
            Next

        End If


        ' Cleared so only text delivered by OkNewList during this dialog is saved.
        SalvaListaCStr = ""

        ' Lista receives the joined text and a fixed title before UpdateList; the handler is
        ' attached before ShowDialog so the dialog can report its text while it is open.
        Dim lista1 As New Lista
        lista1.ListContent = values
        lista1.ListTitle = "Fields excluded from comparison"
        lista1.UpdateList()
        AddHandler lista1.OkNewList, AddressOf OkNewList
        Dim r As System.Windows.Forms.DialogResult = lista1.ShowDialog()

        If r = System.Windows.Forms.DialogResult.OK Then     'Evita di fare se esce dal secondo not modal dialogbox con cancel

            ' Split of an empty string still returns one empty element, so the branch below runs
            ' after any OK and rewrites the registry value.
            Dim NewListOfExcludedFields() As String = Split(SalvaListaCStr, vbNewLine)

            If NewListOfExcludedFields.Length > 0 Then
                ' Collects the non-blank lines, growing the array only when needed: it starts with
                ' one slot, so the first kept line fits and the second triggers ReDim Preserve to
                ' two slots. Lines are stored untrimmed. Example: 'ID', '', '  ', 'Stamp ' keep
                ' 'ID' and 'Stamp ' with count 2.
                Dim NewListOfNoneExtraEmptyExcludedFields(0) As String
                Dim count As Integer = 0
                For Each value1 As String In NewListOfExcludedFields
                    If value1.Trim <> "" Then
                        count += 1
                        If NewListOfNoneExtraEmptyExcludedFields.Length < count Then
                            ReDim Preserve NewListOfNoneExtraEmptyExcludedFields(count - 1)
                        End If
                        NewListOfNoneExtraEmptyExcludedFields(count - 1) = value1
                    End If
                Next

                ' The key is created when it cannot be opened; the existing value is deleted first
                ' and then written again as a multi-string.
                Dim key As RegistryKey = GetKey32("HKEY_CURRENT_USER\Software\ELVENO Technology Srl\BelnoNor", True)
                If key Is Nothing Then
                    key = CreateSubKey32("HKEY_CURRENT_USER\Software\ELVENO Technology Srl\BelnoNor")
                End If

                If key.GetValue("ExcludedFromComparison") IsNot Nothing Then
                    key.DeleteValue("ExcludedFromComparison")
                End If


                ' count decides, not the array length: with no kept lines the one-slot array still
                ' holds Nothing, so a zero-length array is written instead.
                If count > 0 Then
                    key.SetValue("ExcludedFromComparison", NewListOfNoneExtraEmptyExcludedFields, RegistryValueKind.MultiString)
                Else
                    Dim EmptylistofExcludedFields(-1) As String
                    key.SetValue("ExcludedFromComparison", EmptylistofExcludedFields, RegistryValueKind.MultiString)
                End If
                key.Close()

            End If
            ' After any OK the comparison is redone with both selected list rows and True as the
            ' third argument, so it runs with the list just saved.
            DatabaseComparer.CompareTables(DatabaseComparer.GetDbControls()(0).IndiceRigaSelezionataNellaGridDelleTabelle, DatabaseComparer.GetDbControls()(1).IndiceRigaSelezionataNellaGridDelleTabelle, True)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Clona una tabella dal database attivo all'altro, previo controllo sul non esistenza in esso della stessa
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ClonaTable(ByVal sender As System.Object, ByVal e As System.EventArgs, ByVal index As Integer)
        ' The index passed by the event is replaced by ActiveIndex, so the table always goes from
        ' the active side to the other.
        index = DatabaseComparer.ActiveIndex

        Dim index2 As Integer

        If index = 0 Then
            index2 = 1
        Else
            index2 = 0
        End If

        ' NomeTabellaSelezionata of the active side names both the source table and the clone.
        Dim dummystr As String = DatabaseComparer.GetDbControls()(index).NomeTabellaSelezionata

        Dim dummydatatable As New DataTable(dummystr)

        ' Copy duplicates schema and rows, so the clone does not share rows with the source. It
        ' keeps the source name, so DataTableCollection.Add throws when the other set already has
        ' that name; the list popup enables this command only when the name is absent there.
        dummydatatable = DatabaseComparer.GetDbControls()(index).MyDataSet.Tables(dummystr).Copy()

        DatabaseComparer.GetDbControls()(index2).MyDataSet.Tables.Add(dummydatatable)
        DatabaseComparer.GetDbControls()(index2).OtherChanges = True

        ' Refreshes the other side as if a table had been added there, which also reloads a table
        ' and re-runs the comparison.
        DbControls_X_TableAddedRemovedOrRenamedOrCloned(index2)
    End Sub


    ''' <summary>
    ''' Clona una porzione delle tabelle dal database attivo all'altro
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CloneSelectedArea(ByVal sender As System.Object, ByVal e As System.EventArgs, ByVal index As Integer)

        ' Copies the values of the cells selected on side index into the other grid, matching
        ' columns by name and rows by position, then recompares and restores both grids' current
        ' cell and scroll position.
        Dim index2 As Integer

        If index = 0 Then
            index2 = 1
        Else
            index2 = 0
        End If

        ' Memo degli stati dove ha visualizzato le varie tabelle
        MemoPosizione(DatabaseComparer.GetDbControls()(index).MyDataGrid, index)
        MemoPosizione(DatabaseComparer.GetDbControls()(index2).MyDataGrid, index2)


        Dim Cella_Datagridviewseleezionata As DataGridViewCell
        Dim ColonnaDiRiferimento0 As String

        For Each Cella_Datagridviewseleezionata In DatabaseComparer.GetDbControls()(index).MyDataGrid.SelectedCells

            ' The column is looked up by its grid column Name in the other grid; a selected cell
            ' whose column has no match there is skipped.
            ColonnaDiRiferimento0 = DatabaseComparer.GetDbControls()(index).MyDataGrid.Columns(Cella_Datagridviewseleezionata.ColumnIndex).Name

            Dim ColonnaTrovata_index As Integer = -1

            Dim i01 As Integer
            For i01 = 0 To DatabaseComparer.GetDbControls()(index2).MyDataGrid.Columns.Count - 1
                If DatabaseComparer.GetDbControls()(index2).MyDataGrid.Columns(i01).Name = ColonnaDiRiferimento0 Then
                    ColonnaTrovata_index = i01
                    Exit For
                End If
            Next
            'se e'stata trovata un corrispondente per la gci della prima lista cerca il cella su quella delal seconda 
            If ColonnaTrovata_index >= 0 Then              'se trovata corrispondee colonna
                Try

                    ' Rows are matched by index only, so a cell on row 4 here is written into row
                    ' 4 of the other grid whatever that row holds.
                    DatabaseComparer.GetDbControls()(index2).MyDataGrid.Rows(Cella_Datagridviewseleezionata.RowIndex).Cells(ColonnaDiRiferimento0).Value = DatabaseComparer.GetDbControls()(index).MyDataGrid.Rows(Cella_Datagridviewseleezionata.RowIndex).Cells(ColonnaDiRiferimento0).Value

                    Try
                        ' When the other row's filler cell is True it is set to False after the
                        ' copy; a missing filler column only raises an error that is ignored.
                        If DatabaseComparer.GetDbControls()(index2).MyDataGrid.Rows(Cella_Datagridviewseleezionata.RowIndex).Cells("_ELVENO_SF_FILLER_").Value Then
                            DatabaseComparer.GetDbControls()(index2).MyDataGrid.Rows(Cella_Datagridviewseleezionata.RowIndex).Cells("_ELVENO_SF_FILLER_").Value = False
                        End If
                    Catch ex As Exception

                    End Try

                Catch ex As Exception
                    ' A failed copy is only logged, and the loop continues with the next selected
                    ' cell.
                    SuperDebugPrint(ex.Message)
                End Try

            End If


        Next

        ' The target is marked as changed, and RidimensionaMappaColoriTabellaCorrente runs on it
        ' after the edits and before the comparison.
        DatabaseComparer.GetDbControls()(index2).OtherChanges = True
        DatabaseComparer.GetDbControls()(index2).RidimensionaMappaColoriTabellaCorrente()

        DatabaseComparer.CompareTables(DatabaseComparer.GetDbControls()(index).IndiceRigaSelezionataNellaGridDelleTabelle, DatabaseComparer.GetDbControls()(index2).IndiceRigaSelezionataNellaGridDelleTabelle, True)


        ' Both ModificaSelezioneInCorso flags are set while restoring, so the CurrentCell changes
        ' in RestorePosizione do not trigger the mirroring in
        ' DbControls_X_Tabella_SelectionChanged.
        DatabaseComparer.GetDbControls()(index).ModificaSelezioneInCorso = True
        DatabaseComparer.GetDbControls()(index2).ModificaSelezioneInCorso = True


        RestorePosizione(DatabaseComparer.GetDbControls()(index).MyDataGrid, index)
        RestorePosizione(DatabaseComparer.GetDbControls()(index2).MyDataGrid, index2)

        DatabaseComparer.GetDbControls()(index).ModificaSelezioneInCorso = False
        DatabaseComparer.GetDbControls()(index2).ModificaSelezioneInCorso = False

    End Sub

    ''' <summary>
    ''' Memorizza lo stato della gridview
    ''' </summary>
    ''' <param name="Grid"></param>
    ''' <param name="index"></param>
    ''' <remarks></remarks>
    Public Sub MemoPosizione(ByVal Grid As DataGridView, ByVal index As Integer)
        ' Nothing is stored for a Nothing grid, and a later RestorePosizione for it finds no
        ' entry.
        If Grid IsNot Nothing Then
            Dim newMemoPosizione As New GridCoordinates

            ' The -1 sentinels remain when the grid has no rows or no current cell.
            newMemoPosizione.Initialize()

            newMemoPosizione.ControlName = Grid.Name
            newMemoPosizione.ControlIndex = index

            If Grid.Rows.Count > 0 Then

                If Grid.CurrentCell IsNot Nothing Then
                    newMemoPosizione.R_CellaCorrente = Grid.CurrentCell.RowIndex
                    newMemoPosizione.C_CellaCorrente = Grid.CurrentCell.ColumnIndex
                End If


                ' Scroll data is captured only for a visible grid; a hidden grid keeps -1 for the
                ' first visible cell and 0 for the offset.
                If Grid.Visible AndAlso Grid.Rows.Count > 0 Then
                    newMemoPosizione.R_PrimaColonnaHiddenWidth = Grid.FirstDisplayedScrollingColumnHiddenWidth

                    newMemoPosizione.R_PrimaCellaVisibile = Grid.FirstDisplayedCell.RowIndex
                    newMemoPosizione.C_PrimaCellaVisibile = Grid.FirstDisplayedCell.ColumnIndex

                    newMemoPosizione.HorizontalScrollingOffset = Grid.HorizontalScrollingOffset

                End If
            End If

            ' Each call appends, so saving a grid twice before a restore leaves two entries, and
            ' the next restore of that grid takes the older one.
            MemoPosizioni.Add(newMemoPosizione)
        End If
    End Sub

    ''' <summary>
    ''' Ripristina lo stato della gridview
    ''' </summary>
    ''' <param name="Grid"></param>
    ''' <param name="index"></param>
    ''' <remarks></remarks>
    Public Sub RestorePosizione(ByVal Grid As DataGridView, ByVal index As Integer)
        ' Restores the first stored entry for this grid name and control index, then removes it.
        If Grid IsNot Nothing Then

            Dim index_elemento As Integer = -1

            Dim a1 As Integer

            For a1 = 0 To MemoPosizioni.Count - 1
                If MemoPosizioni(a1).ControlName = Grid.Name And MemoPosizioni(a1).ControlIndex = index Then
                    index_elemento = a1
                    Exit For
                End If
            Next

            If index_elemento > -1 Then
                Dim R_CellaCorrente As Integer = MemoPosizioni(index_elemento).R_CellaCorrente
                Dim C_CellaCorrente As Integer = MemoPosizioni(index_elemento).C_CellaCorrente
                Dim R_PrimaColonnaHiddenWidth As Integer = MemoPosizioni(index_elemento).R_PrimaColonnaHiddenWidth
                Dim R_PrimaCellaVisibile As Integer = MemoPosizioni(index_elemento).R_PrimaCellaVisibile
                Dim C_PrimaCellaVisibile As Integer = MemoPosizioni(index_elemento).C_PrimaCellaVisibile
                Dim HorizontalScrollingOffset As Integer = MemoPosizioni(index_elemento).HorizontalScrollingOffset

                If Grid.Rows.Count > 0 Then
                    If MemoPosizioni(index_elemento).C_CellaCorrente >= 0 Then
                        ' Rows are clamped to the current row count. Example: saved row 15 with 10
                        ' rows now restores row 9.
                        If R_CellaCorrente >= Grid.Rows.Count Then
                            R_CellaCorrente = Grid.Rows.Count - 1
                        End If
                        ' The current cell is set only when its column is visible.
                        If R_CellaCorrente >= 0 AndAlso Grid.Columns(C_CellaCorrente).Visible Then
                            Grid.CurrentCell = Grid.Rows(R_CellaCorrente).Cells(C_CellaCorrente)
                        End If
                    End If


                    If Grid.Visible Then
                        If R_PrimaCellaVisibile >= Grid.Rows.Count Then
                            R_PrimaCellaVisibile = Grid.Rows.Count - 1
                        End If
                        ' If the first visible row was saved as -1, AndAlso stops before
                        ' Columns(-1) is read.
                        If R_PrimaCellaVisibile >= 0 AndAlso Grid.Columns(C_PrimaCellaVisibile).Visible Then
                            Grid.FirstDisplayedCell = Grid.Rows(R_PrimaCellaVisibile).Cells(C_PrimaCellaVisibile)
                        End If
                        ' A failure while setting the horizontal offset is ignored.
                        Try
                            Grid.HorizontalScrollingOffset = HorizontalScrollingOffset
                        Catch ex As Exception

                        End Try

                    End If
                End If

                ' The entry is removed even when the grid now has no rows, so each entry is used
                ' once.
                MemoPosizioni.RemoveAt(index_elemento)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Change font menu handler
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FontToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FontToolStripMenuItem.Click

        ' The font size is stored as an integer string of points times 100. Example: the default
        ' 825 becomes 8.25 points, and a chosen 9.75 point font is saved as 975.
        Dim fontDialog1 As New System.Windows.Forms.FontDialog()

        Dim a1 As Integer, f0 As Single
        Integer.TryParse(DatabaseComparer.GeneralSettings.GetGeneralSetting("FontSize", "825").settingValue, a1)
        f0 = a1 / 100
        fontDialog1.Font = New Drawing.Font(DatabaseComparer.GeneralSettings.GetGeneralSetting("FontFamily", "Microsoft Sans Serif").settingValue, f0)

        ' The dialog result is not checked: after Cancel the dialog's Font is still the one
        ' assigned above, so the same family and size are saved again.
        fontDialog1.ShowDialog()
        DatabaseComparer.GeneralSettings.SetGeneralSetting("FontFamily", New AppLevelECTSetting(fontDialog1.Font.FontFamily.Name))
        DatabaseComparer.GeneralSettings.SetGeneralSetting("FontSize", New AppLevelECTSetting(CInt(fontDialog1.Font.Size * 100).ToString))

        fontDialog1.Dispose()

        ' ChangeFont takes the font from DatabaseComparer.GetGridFont and applies it to the form
        ' and the open controls.
        ChangeFont()

        WindowState = FormWindowState.Maximized
    End Sub


    ''' <summary>
    ''' Applies the grid font to the menu bar, the resize-mode combo, the whole form and the open
    ''' database controls, scaling the minimum form font size with the screen DPI.
    ''' </summary>
    Public Sub ChangeFont()


        Dim dima1 As System.Drawing.Graphics = Me.CreateGraphics

        ' At 96 DPI the factor is 1 and the minimum is 18; at 120 DPI the factor is 1.25 and
        ' CInt(22.5) rounds to the even value 22.
        Dim newresolutioncorrectionfactor As Double = dima1.DpiX / 96
        Dim MinimumFormFontSize As Integer = CInt(18 * newresolutioncorrectionfactor)

        Dim Font1 As System.Drawing.Font = DatabaseComparer.GetGridFont()
        MainMenuStripBar.Font = Font1

        ' The combo is sized from the rendered text of its second item, so the combo needs at
        ' least two items: height as measured, width 1.2 times. Example: a 100 by 15 pixel measure
        ' gives a 120 by 15 combo. The Graphics object is disposed right after measuring.
        Dim dima As SizeF = StringModule.DimensionestringaGenerico(dima1, AutomaticColumnSizeAdjustment.Items(1).ToString, Font1)
        dima1.Dispose()

        FontToolStripMenuItem.Height = CInt(dima.Height)
        AutomaticColumnSizeAdjustment.Height = CInt(dima.Height)
        AutomaticColumnSizeAdjustment.Width = CInt(dima.Width * 1.2)
        AutomaticColumnSizeAdjustment.Font = Font1

        FormAndControlModule.ChangeFont(Me, Font1, MinimumFormFontSize)

        ' Only controls whose Attivo is True get the new font here.
        If DatabaseComparer.GetDbControls()(0) IsNot Nothing AndAlso DatabaseComparer.GetDbControls()(0).Attivo Then
            DatabaseComparer.GetDbControls()(0).ChangeFont(Font1)
        End If

        If DatabaseComparer.GetDbControls()(1) IsNot Nothing AndAlso DatabaseComparer.GetDbControls()(1).Attivo Then
            DatabaseComparer.GetDbControls()(1).ChangeFont(Font1)
        End If
    End Sub


    ''' <summary>
    ''' Something has been selected on a radio button command on the dropdown menu to set the the columns behaviour
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AutomaticColumnSizeAdjustment_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutomaticColumnSizeAdjustment.SelectedIndexChanged
        ' The chosen index becomes the resize mode, is saved to the settings and is pushed to each
        ' non-Nothing control.
        DatabaseComparer.ColumnResizeMode = AutomaticColumnSizeAdjustment.SelectedIndex
        DatabaseComparer.GeneralSettings.SetGeneralSetting("ColumnResizeMode", New AppLevelECTSetting(DatabaseComparer.ColumnResizeMode))

        If DatabaseComparer.GetDbControls()(0) IsNot Nothing Then

            DatabaseComparer.GetDbControls()(0).AggiornaColumnResizeMode(DatabaseComparer.ColumnResizeMode)
        End If

        If DatabaseComparer.GetDbControls()(1) IsNot Nothing Then
            DatabaseComparer.GetDbControls()(1).AggiornaColumnResizeMode(DatabaseComparer.ColumnResizeMode)
        End If
    End Sub


#Region "Arrow buttons"

    Private Sub UpTopButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpTopButton.Click
        UpTopButton_Click_Code()
    End Sub

    ''' <summary>
    ''' Arrow button
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpTopButton_Click_Code()
        ' Goes to entry 0 of the active side's DifferentRowsList: clears the selection, selects
        ' that row and makes its first cell current.
        If DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).DifferentRowsList.Count > 0 Then

            DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).MyDataGrid.ClearSelection()

            DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).MyDataGrid.Rows.Item(DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).DifferentRowsList(0)).Selected = True
            DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).MyDataGrid.CurrentCell = DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).MyDataGrid.Rows.Item(DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).DifferentRowsList(0)).Cells(0)

            ' The explicit call mirrors the new selection onto the other side and updates
            ' CurrentRowIndex for the next step.
            DbControls_X_Tabella_SelectionChanged(DatabaseComparer.ActiveIndex)
        End If

    End Sub

    Private Sub Up1button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Up1button.Click
        Up1button_Click_Code()
    End Sub

    ''' <summary>
    ''' Arrow button
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Up1button_Click_Code()
        If DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).DifferentRowsList.Count > 0 Then
            For index As Integer = DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).DifferentRowsList.Count - 1 To 0 Step -1
                ' Scanning from the end, the first listed row strictly smaller than CurrentRowIndex
                ' is taken. With {2, 7, 12} and CurrentRowIndex 9 that is row 7. If no entry
                ' qualifies, nothing changes.
                If DatabaseComparer.CurrentRowIndex > DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).DifferentRowsList(index) Then
                    DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).MyDataGrid.ClearSelection()
                    DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).MyDataGrid.Rows(DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).DifferentRowsList(index)).Selected = True
                    DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).MyDataGrid.CurrentCell = DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).MyDataGrid.Rows(DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).DifferentRowsList(index)).Cells(0)
                    DbControls_X_Tabella_SelectionChanged(DatabaseComparer.ActiveIndex)
                    Exit For
                End If
            Next index
        End If
    End Sub

    Private Sub Down1button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Down1button.Click
        Down1button_Click_Code()
    End Sub

    ''' <summary>
    ''' Arrow button
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Down1button_Click_Code()
        If DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).DifferentRowsList.Count > 0 Then
            For index As Integer = 0 To DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).DifferentRowsList.Count - 1
                ' The first listed row strictly greater than CurrentRowIndex is taken. With {2, 7,
                ' 12} and CurrentRowIndex 7 that is row 12, so the current row is never chosen again.
                If DatabaseComparer.CurrentRowIndex < DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).DifferentRowsList(index) Then
                    DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).MyDataGrid.ClearSelection()
                    DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).MyDataGrid.Rows(DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).DifferentRowsList(index)).Selected = True
                    DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).MyDataGrid.CurrentCell = DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).MyDataGrid.Rows(DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).DifferentRowsList(index)).Cells(0)
                    DbControls_X_Tabella_SelectionChanged(DatabaseComparer.ActiveIndex)
                    Exit For
                End If
            Next index
        End If
    End Sub

    Private Sub DownBottomButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DownBottomButton.Click
        DownBottomButton_Click_code()
    End Sub

    ''' <summary>
    ''' Arrow button
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DownBottomButton_Click_code()
        ' Goes to the last entry of the list, with the same steps as the top button.
        If DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).DifferentRowsList.Count > 0 Then
            DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).MyDataGrid.ClearSelection()
            DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).MyDataGrid.Rows(DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).DifferentRowsList(DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).DifferentRowsList.Count - 1)).Selected = True
            DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).MyDataGrid.CurrentCell = DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).MyDataGrid.Rows(DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).DifferentRowsList(DatabaseComparer.GetDbControls()(DatabaseComparer.ActiveIndex).DifferentRowsList.Count - 1)).Cells(0)
            DbControls_X_Tabella_SelectionChanged(DatabaseComparer.ActiveIndex)
        End If
    End Sub
#End Region

    Private Sub XdbEditor_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Alt with Down, Up, Home or End runs the same code as the four arrow buttons;
        ' SuppressKeyPress also marks the key as handled, so it is not processed further.
        If e.KeyCode = System.Windows.Forms.Keys.Down AndAlso e.Alt Then
            Down1button_Click_Code()
            e.SuppressKeyPress = True
        End If

        If e.KeyCode = System.Windows.Forms.Keys.Up AndAlso e.Alt Then
            Up1button_Click_Code()
            e.SuppressKeyPress = True
        End If

        If e.KeyCode = System.Windows.Forms.Keys.Home AndAlso e.Alt Then
            UpTopButton_Click_Code()
            e.SuppressKeyPress = True
        End If
        If e.KeyCode = System.Windows.Forms.Keys.End AndAlso e.Alt Then
            DownBottomButton_Click_code()
            e.SuppressKeyPress = True
        End If

    End Sub

    Private Sub AutomaticColumnSizeAdjustment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutomaticColumnSizeAdjustment.Click
    End Sub

    Private Sub PannelloContenitore_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PannelloContenitore.Paint
    End Sub
End Class
End Namespace
