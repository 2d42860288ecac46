' Manages device groups in the editor: a grid over the "Groups" table of
' ActiveDevice.CurrentDevice.DeviceDataSet, driven by GroupsNavigator, plus a list of objects tied
' to the current group, a list of objects in no group, and the current group's notes. Objects in
' "Channels" and in tables whose names contain "Calibration" record membership in a GroupID column
' as an upper-cased, semicolon-separated list of group IDs. AggiungiNomeGruppoInElemento extends
' that list and SostituisciNomeGruppoInElemento edits it, and renaming, moving and ambiguity
' repair all go through these two. After a change, handlers raise LogicallyDeclaredChangeFlag,
' call CalibrationImporter.UpdateChangeFlagAndRefresh, and rebuild the two lists and the notes
' through the Aggiorna_ methods. Edits that alter the grid are bracketed by PushGridState and
' ApplyAndPopGridState, and the m_InsideCambiagruppo flag keeps the rename and visibility routines
' from running inside each other.
Imports System.ComponentModel
Imports ECTDbClassLibrary
Imports ECTDbClassLibrary.CymeTix
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports GallaNor.CommonModuleAC
Imports DeviceCalibration
Imports DeviceContext
Imports DeviceEditorControlRegistry
Imports DeviceEditorHost

Namespace IxdeLio
Public Class GroupsControl

    ''' <summary>
    ''' InitializeComponent runs first because every later step touches designer-created controls.
    ''' The three grids then get taller rows, and the search box gets its key hook and its tooltip
    ''' from CalibrationImporter.LanguageCode. CalibrationImporter applies its tab order, captions
    ''' are loaded for the "frmDeviceEditor" form section, and the navigator buttons get tooltips
    ''' from the menu section named after the current descriptor.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ' Under Mono the rows keep the template's 17 pixels and their text cells are drawn empty (see ListaVariabiliElfe).
        For Each grid In {GROUP_DATAGRID, GroupRelatedObjectsList, GroupFreeObjectsList}
            ' Row height is raised to the font height plus 9 but never lowered: with a 17-pixel
            ' template and a 13-pixel font the rows become 22 pixels, while a template already
            ' taller than the font plus 9 is left as it is.
            grid.RowTemplate.Height = Math.Max(grid.RowTemplate.Height, grid.Font.Height + 9)
        Next
        ' The preview hook goes on the hosted Control inside RICERCATO_Group, while the search on
        ' Enter is handled in RICERCATO_Group_KeyDown.
        AddHandler RICERCATO_Group.Control.PreviewKeyDown, AddressOf CalibrationImporter.AllowInputKeyOnPreview
        RICERCATO_Group.ToolTipText = CalibrationImporter.LanguageCode
        CalibrationImporter.ApplyTabOrderScheme(Me)

        IxneLor.FormAndControlModule.Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)
        GroupsNavigator.Visible = True
        ' These four tooltips come from the menu section named after the current descriptor,
        ' unlike the grid captions elsewhere in this control, which use the fixed
        ' "frmDeviceEditor" section.
        Groups_Navigator_Aggiungi.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_ADD", Nothing)
        Groups_Navigator_Elimina.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_DELETE", Nothing)
        Groups_Navigator_EliminaInutilizzati.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_DELETE_UNUSED", Nothing)
        Groups_navigator_Reorganize.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_DISAMBIGUATE_HOMONYMS", Nothing)

        CalibrationImporter.SetNavigatorTooltips(GroupsNavigator)
    End Sub

    ''' <summary>
    ''' A change of this navigator text is the cue that the current group changed. The related list,
    ''' the unassigned list and the notes are rebuilt and the buttons updated, but only once the
    ''' device database file is open and checked, because every rebuild reads
    ''' ActiveDevice.CurrentDevice's data set.
    ''' </summary>
    Private Sub Groups_Navigator_text_TextChanged(sender As Object, e As EventArgs) Handles Groups_Navigator_text.TextChanged
        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then

            Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
            Aggiorna_ListaOggettiCollegatiANessunGruppo()
            Aggiorna_Note()
            CalibrationImporter.UpdateGroupButtons()
        End If
    End Sub

    Private Sub Groups_Navigator_text_Click(sender As Object, e As EventArgs) Handles Groups_Navigator_text.Click

    End Sub

    ''' <summary>
    ''' Deletes the current group only when nothing references it.
    ''' ListaOggettiCollegatiAQuestoGruppo is called with True as its last argument and fills Fate
    ''' with the objects tied to the group. An empty Fate lets the row go; otherwise the group is
    ''' kept and message 12 lists the objects' factory names.
    ''' </summary>
    Private Sub Groups_Navigator_Elimina_Click(sender As Object, e As EventArgs) Handles Groups_Navigator_Elimina.Click
        Dim nt As String = "Groups"

        ' -------------------------------------------------
        ' controllo che la tabella esista
        If Not ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains(nt) Then
            Exit Sub
        End If

        ' An empty binding list would leave Current with nothing to cast, so the delete is skipped
        ' and only the buttons are refreshed.
        If GroupsNavigator.BindingSource.List.Count > 0 Then
            Dim ricordo As DataRow = CType(GroupsNavigator.BindingSource.Current, DataRowView).Row
            Dim GroupID As String = ricordo("ID")
            Dim ElencoNames As String = ""
            Dim Fate As New List(Of ECTDevice.Fata)
            Dim UnusedFate As New List(Of ECTDevice.Fata)
            ActiveDevice.CurrentDevice.ListaOggettiCollegatiAQuestoGruppo(GroupID, Fate, UnusedFate, True)
            Dim IsUnused As Boolean = (Fate.Count = 0)

            If Not IsUnused Then
                Dim all(Fate.Count - 1) As String
                For i = 0 To Fate.Count - 1
                    all(i) = Fate(i).FactoryName
                Next
                ' Example: factory names "P1" and "P2" give "P1 P2", passed as the single message
                ' argument behind a line break so the names start on a new line.
                ElencoNames = Join(all, " ")
                Dim elementi() As String = {vbCrLf & ElencoNames}
                Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, vbOKOnly, 12, elementi)
            Else
                ' Delete followed by AcceptChanges takes the row out of the table at once rather
                ' than leaving it in the Deleted state. AcceptChanges acts on the whole device
                ' data set, so every other pending row change is accepted at the same time.
                ricordo.Delete()
                ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()
                ' se sono arrivato qui vuol dire che non sto usando il gruppo da cancellare e quindi è sicuro eliminarlo sia dalla lista gruppi che da quella degli oggetti
                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                ' The change flag is refreshed before RefreshGroupGrids, so the grids and then the
                ' three dependent views are rebuilt from a table that no longer holds the group.
                CalibrationImporter.UpdateChangeFlagAndRefresh()
                CalibrationImporter.RefreshGroupGrids()
                Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
                Aggiorna_ListaOggettiCollegatiANessunGruppo()
                Aggiorna_Note()
                CalibrationImporter.UpdateGroupButtons()
            End If
        End If

        CalibrationImporter.UpdateGroupButtons()
    End Sub

    ''' <summary>
    ''' Rebuilds GroupRelatedObjectsList as an unbound grid. On every call the columns are dropped
    ''' and re-created with translated headers, then one row is added per object that
    ''' ListaOggettiCollegatiAQuestoGruppo returns for the current group. The grid stays hidden with
    ''' autosizing off during the rebuild, and column sizes are applied only after the rows are in.
    ''' </summary>
    Public Sub Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
        GroupRelatedObjectsList.Visible = False
        GroupRelatedObjectsList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

        ' qui aggiorno l'elenco degli oggetti collegati al gruppo selezionato

        GroupRelatedObjectsList.Rows.Clear()

        GroupRelatedObjectsList.Columns.Clear()
        GroupRelatedObjectsList.Columns.Add("FactoryName", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing))
        ' TableName holds the untranslated table name in a hidden column because AttivaOggetto and
        ' Spostaingruppo_Click branch on it, while TableTranslatedName shows the caption to the
        ' user.
        GroupRelatedObjectsList.Columns.Add("TableName", "")
        GroupRelatedObjectsList.Columns("TableName").Visible = False
        GroupRelatedObjectsList.Columns.Add("TableTranslatedName", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_CONTAINERNAME", Nothing))
        GroupRelatedObjectsList.Columns.Add("Descriptor", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_DESCRIPTORNAME", Nothing))
        GroupRelatedObjectsList.Columns.Add("Offset", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_RELATIVEADDRESS", Nothing))

        ' The six table captions are looked up once per rebuild and reused for every row;
        ' Aggiorna_ListaOggettiCollegatiANessunGruppo repeats the same lookups.
        Dim channels As String = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_CHANNELS", Nothing)
        Dim values As String = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_VALUES", Nothing)
        Dim axis As String = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_SHAREDAXES", Nothing)
        Dim curves As String = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_CURVES", Nothing)
        Dim maps As String = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_MAPS", Nothing)
        Dim cuboids As String = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_CUBOIDS", Nothing)

        ' When groups are not bound, the grid is just emptied. Otherwise the nested checks stop at
        ' a missing navigator, binding source or current row, or at an empty ID; each of these
        ' leaves the re-created columns with no rows.
        If ControlRegistry.EditorFlagGroupsBound Then
            If GroupsNavigator IsNot Nothing Then
                If GroupsNavigator.BindingSource IsNot Nothing Then
                    If GroupsNavigator.BindingSource.Current IsNot Nothing Then

                        Dim ricordo As DataRow = CType(GroupsNavigator.BindingSource.Current, DataRowView).Row
                        Dim GroupID As String = ricordo("ID")

                        If GroupID <> "" Then
                            Dim fate As New List(Of ECTDevice.Fata)
                            Dim Unusedfate As New List(Of ECTDevice.Fata)
                            ' Here the last argument is False, whereas the delete handler passes
                            ' True. The call also fills Unusedfate, but this grid does not show
                            ' it.
                            ActiveDevice.CurrentDevice.ListaOggettiCollegatiAQuestoGruppo(GroupID, fate, Unusedfate, False)

                            GroupRelatedObjectsList.Rows.Clear()
                            If fate.Count > 0 Then
                                ' All rows are created in one call, and k walks them in the same
                                ' order as fate, so row k always shows fate item k.
                                GroupRelatedObjectsList.Rows.Add(fate.Count)
                                Dim k As Integer = -1
                                For Each riga In fate
                                    k = k + 1
                                    ' Objects belonging to another calibration descriptor are
                                    ' painted gray on every cell, and an empty CalibrationTypeID
                                    ' counts as active. Example: with NomeDesAttivo "D1", an
                                    ' object of "D1" or "" stays white and one of "D2" turns gray,
                                    ' which later makes AttivaOggetto ignore it.
                                    Dim Attivo As Boolean = (riga.CalibrationTypeID = ActiveDevice.CurrentDevice.NomeDesAttivo) Or (riga.CalibrationTypeID = "")
                                    For Each cella As Windows.Forms.DataGridViewCell In GroupRelatedObjectsList.Rows(k).Cells
                                        If Attivo = False Then
                                            cella.Style.BackColor = Color.Gray
                                        Else
                                            cella.Style.BackColor = Color.White
                                        End If
                                    Next
                                    GroupRelatedObjectsList.Rows(k).Cells("FactoryName").Value = riga.FactoryName
                                    GroupRelatedObjectsList.Rows(k).Cells("TableName").Value = riga.TableName

                                    GroupRelatedObjectsList.Rows(k).Cells("Descriptor").Value = riga.CalibrationTypeID
                                    ' The Offset column takes ChannelIndex for channels and
                                    ' CalibrationOffset for the five calibration tables. A
                                    ' TableName outside these six leaves the caption and Offset
                                    ' cells empty. AttivaOggetto later compares this Offset with
                                    ' TabAdr or OffsetByte.
                                    Select Case riga.TableName
                                        Case "Channels"
                                            GroupRelatedObjectsList.Rows(k).Cells("TableTranslatedName").Value = channels
                                            GroupRelatedObjectsList.Rows(k).Cells("Offset").Value = riga.ChannelIndex
                                        Case "CalibrationValues"
                                            GroupRelatedObjectsList.Rows(k).Cells("TableTranslatedName").Value = values
                                            GroupRelatedObjectsList.Rows(k).Cells("Offset").Value = riga.CalibrationOffset
                                        Case "CalibrationSharedAxes"
                                            GroupRelatedObjectsList.Rows(k).Cells("TableTranslatedName").Value = axis
                                            GroupRelatedObjectsList.Rows(k).Cells("Offset").Value = riga.CalibrationOffset
                                        Case "CalibrationCurves"
                                            GroupRelatedObjectsList.Rows(k).Cells("TableTranslatedName").Value = curves
                                            GroupRelatedObjectsList.Rows(k).Cells("Offset").Value = riga.CalibrationOffset
                                        Case "CalibrationMaps"
                                            GroupRelatedObjectsList.Rows(k).Cells("TableTranslatedName").Value = maps
                                            GroupRelatedObjectsList.Rows(k).Cells("Offset").Value = riga.CalibrationOffset
                                        Case "CalibrationCuboids"
                                            GroupRelatedObjectsList.Rows(k).Cells("TableTranslatedName").Value = cuboids
                                            GroupRelatedObjectsList.Rows(k).Cells("Offset").Value = riga.CalibrationOffset
                                    End Select

                                Next

                            End If
                        End If
                    End If
                End If
            End If
        Else
            GroupRelatedObjectsList.Rows.Clear()
        End If

        ' The delete button on the groups control held by ControlRegistry is enabled whenever the
        ' "Groups" table has at least one row, whether or not the current group is in use. This
        ' line also runs when groups are not bound.
        If ControlRegistry.GetGroups() IsNot Nothing Then ControlRegistry.GetGroups().Groups_Navigator_Elimina.Enabled = (ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Select.Length > 0)

        ' FactoryName fills the spare width, the caption and offset columns get fixed widths of 70
        ' and 60 pixels, and Descriptor fits its displayed cells; the grid is shown only after
        ' this.
        GroupRelatedObjectsList.Columns("FactoryName").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        GroupRelatedObjectsList.Columns("TableTranslatedName").Width = 70
        GroupRelatedObjectsList.Columns("Descriptor").AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        GroupRelatedObjectsList.Columns("Offset").Width = 60
        GroupRelatedObjectsList.Visible = True
    End Sub

    ''' <summary>
    ''' Copies the current group's Notes into NotesControl. If groups are not bound, or there is no
    ''' navigator, binding source or current row, the box keeps whatever text it had. Setting Text
    ''' here raises NotesControl_TextChanged.
    ''' </summary>
    Public Sub Aggiorna_Note()
        If ControlRegistry.EditorFlagGroupsBound Then
            If GroupsNavigator IsNot Nothing Then
                If GroupsNavigator.BindingSource IsNot Nothing Then
                    If GroupsNavigator.BindingSource.Current IsNot Nothing Then
                        Dim ricordo As DataRow = CType(GroupsNavigator.BindingSource.Current, DataRowView).Row
                        Dim NoteInThisRecord As String = ricordo("Notes")
                        NotesControl.Text = NoteInThisRecord
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lists objects that belong to no group. Unlike the related list, this grid is data-bound: a
    ''' fresh five-column string DataTable is filled and assigned as DataSource, so the grid creates
    ''' its columns from dt. Headers, widths and gray rows are applied after binding, and the grid
    ''' is hidden and read-only while this runs.
    ''' </summary>
    Public Sub Aggiorna_ListaOggettiCollegatiANessunGruppo()
        GroupFreeObjectsList.Visible = False
        GroupFreeObjectsList.ReadOnly = True
        GroupFreeObjectsList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

        Dim channels As String = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_CHANNELS", Nothing)
        Dim values As String = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_VALUES", Nothing)
        Dim axis As String = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_SHAREDAXES", Nothing)
        Dim curves As String = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_CURVES", Nothing)
        Dim maps As String = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_MAPS", Nothing)
        Dim cuboids As String = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_CUBOIDS", Nothing)

        Dim dt As New DataTable
        dt.Columns.Add("FactoryName", Type.GetType("System.String"))
        dt.Columns.Add("TableName", Type.GetType("System.String"))
        dt.Columns.Add("TableTranslatedName", Type.GetType("System.String"))

        dt.Columns.Add("Descriptor", Type.GetType("System.String"))
        ' Offset is stored as text here, so AttivaOggetto and the move handlers convert it back
        ' when they read it into an Integer; for example, "512" becomes 512.
        dt.Columns.Add("Offset", Type.GetType("System.String"))

        Dim UnusedFate As New List(Of ECTDevice.Fata)
        Dim k As Integer = -1
        ' Without bound groups, dt stays empty but is still bound below, so the grid shows its
        ' headers with no rows.
        If ControlRegistry.EditorFlagGroupsBound Then

            If GroupsNavigator IsNot Nothing Then
                If GroupsNavigator.BindingSource IsNot Nothing Then
                    ' --------------------------------------------------
                    ' Cerco gli oggetti non collegati a nessun gruppo
                    ActiveDevice.CurrentDevice.ListaOggettiCollegatiANessunGruppo(UnusedFate)

                    If UnusedFate.Count > 0 Then
                        k = -1

                        For Each riga In UnusedFate
                            k = k + 1
                            Dim Tableid As String = ""
                            Dim offset As String = ""
                            Select Case riga.TableName
                                Case "Channels"
                                    Tableid = channels
                                    offset = riga.ChannelIndex.ToString
                                Case "CalibrationValues"
                                    Tableid = values
                                    offset = riga.CalibrationOffset.ToString
                                Case "CalibrationSharedAxes"
                                    Tableid = axis
                                    offset = riga.CalibrationOffset.ToString
                                Case "CalibrationCurves"
                                    Tableid = curves
                                    offset = riga.CalibrationOffset.ToString
                                Case "CalibrationMaps"
                                    Tableid = maps
                                    offset = riga.CalibrationOffset.ToString
                                Case "CalibrationCuboids"
                                    Tableid = cuboids
                                    offset = riga.CalibrationOffset.ToString
                            End Select
                            ' Values must be passed in dt's column order: factory name, raw table
                            ' name, caption, descriptor, offset.
                            dt.Rows.Add(riga.FactoryName, riga.TableName, Tableid, riga.CalibrationTypeID, offset)
                        Next

                    End If
                End If
            End If
        Else
            ' se non c'è un documento dati allora la Unused list è vuota
        End If

        ' Binding a new table makes the grid regenerate its columns, which is why the header texts
        ' and sizes are set after this line.
        GroupFreeObjectsList.DataSource = dt

        GroupFreeObjectsList.Columns("FactoryName").HeaderText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing)
        GroupFreeObjectsList.Columns("FactoryName").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        GroupFreeObjectsList.Columns("TableName").HeaderText = ""
        GroupFreeObjectsList.Columns("TableName").Visible = False
        GroupFreeObjectsList.Columns("TableTranslatedName").HeaderText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_CONTAINERNAME", Nothing)
        GroupFreeObjectsList.Columns("TableTranslatedName").Width = 70
        GroupFreeObjectsList.Columns("Descriptor").HeaderText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_DESCRIPTORNAME", Nothing)
        GroupFreeObjectsList.Columns("Descriptor").AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
        GroupFreeObjectsList.Columns("Offset").HeaderText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_RELATIVEADDRESS", Nothing)
        GroupFreeObjectsList.Columns("Offset").Width = 60

        ' Gray marking relies on grid row k matching UnusedFate item k, which holds because dt
        ' rows were added in that order. Only inactive rows are touched, since freshly bound rows
        ' carry no earlier color.
        k = -1
        For Each riga In UnusedFate
            k = k + 1
            Dim AttivoDescriptor As Boolean = (riga.CalibrationTypeID = ActiveDevice.CurrentDevice.NomeDesAttivo) Or (riga.CalibrationTypeID = "")
            If AttivoDescriptor = False Then
                GroupFreeObjectsList.Rows(k).DefaultCellStyle.BackColor = Color.Gray
            End If
        Next
        GroupFreeObjectsList.Visible = True
    End Sub

    ''' <summary>
    ''' Grid state is pushed before UpdateChangeFlagAndRefresh and popped after it, so whatever the
    ''' refresh resets on GROUP_DATAGRID is restored. RefreshGroupGrids then runs last, on the
    ''' restored grid.
    ''' </summary>
    Private Sub GROUP_DATAGRID_CellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GROUP_DATAGRID.CellEndEdit
        CalibrationImporter.PushGridState(GROUP_DATAGRID)
        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
        CalibrationImporter.UpdateChangeFlagAndRefresh()
        CalibrationImporter.ApplyAndPopGridState(GROUP_DATAGRID)
        CalibrationImporter.RefreshGroupGrids()
    End Sub

    Private Sub GROUP_DATAGRID_CellValidated(sender As Object, e As Windows.Forms.DataGridViewCellEventArgs) Handles GROUP_DATAGRID.CellValidated

    End Sub

    Private Sub GROUP_DATAGRID_KeyDown(sender As Object, e As KeyEventArgs) Handles GROUP_DATAGRID.KeyDown

        ' Key handling is delegated to CalibrationImporter, and the group grids are refreshed
        ' after every key, whichever key it was.
        CalibrationImporter.MorphedTastoPremutoInDataGridView(GROUP_DATAGRID, e)
        CalibrationImporter.RefreshGroupGrids()
    End Sub

    Private Sub GROUP_ID_DoubleClick(sender As Object, e As EventArgs) Handles GROUP_ID.DoubleClick

    End Sub

    ' ------------------------------------------------------------------
    ' Cambia il nome di gruppo nell'elenco dei gruppi
    '  e nelle tabelle figlie che lo contengono
    ' ------------------------------------------------------------------
    Private Sub Cambia_Nome_id_Gruppi(ByVal Richiesto As String)
        ' m_InsideCambiagruppo blocks re-entry while a rename runs, including from
        ' GROUP_VISIBLE_Validating; every exit path below clears it again before leaving.
        If m_InsideCambiagruppo Then Exit Sub
        m_InsideCambiagruppo = True
        Dim newid As String = Richiesto
        ' -------------------------------------------------
        Dim newPosition As Integer
        ' Reading Position is wrapped so that any failure just abandons the rename, after logging
        ' "catch" and clearing the guard.
        Try
            newPosition = GroupsNavigator.BindingSource.Position
        Catch
            SuperDebugPrint("catch")
            m_InsideCambiagruppo = False
            Exit Sub
        End Try

        ' Position is -1 when the binding source has no rows, in which case nothing is renamed.
        If newPosition >= 0 Then
            ' -------------------------------------------------
            ' nel caso gli id siano identici data l'editazione interrotta
            Dim currentid = CType(GroupsNavigator.BindingSource.List.Item(newPosition), DataRowView).Row("ID").ToString
            ' An unchanged ID, compared case-sensitively, needs no work.
            If newid = currentid Then
                m_InsideCambiagruppo = False
                Exit Sub
            End If
            ' -------------------------------------------------
            ' controllo della non dualità dell'ID 
            If newid.ToUpper <> currentid.ToUpper Then 'se il nuovo id è solo diverso per maiuscole e minuscole allora non controllo la presenbza in giro dell'id senza distinzione di maiuscole e minuscole
                ' The availability test is skipped when the new ID differs only in letter case, so
                ' a stored "Abc" can become "ABC" without the old row counting as a clash. For any
                ' other name, IsValueAvailable returning True refuses the rename: message 11 is
                ' shown and GROUP_ID gets the old ID back.
                Dim Filtro As String = "ID='" & newid & "'"
                If CalibrationImporter.IsValueAvailable("Groups", Filtro, newid, currentid) Then
                    Dim elementi() As String = {""}
                    Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, vbOKOnly, 11, elementi)
                    GROUP_ID.Text = currentid
                    m_InsideCambiagruppo = False
                    Exit Sub
                End If
            End If
            ' -------------------------------------------------
            ' cambio l'id delle figlie
            Dim oldCursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current
            ' -------------------------------------------------

            For Each Tabella As System.Data.DataTable In ActiveDevice.CurrentDevice.DeviceDataSet.Tables
                ' aggiorno tutte le tabelle figlie  di eventuali modifiche  nel parent id
                If Tabella.TableName <> "Groups" Then
                    ' Child tables are all tables other than "Groups" whose name contains
                    ' "Calibration" or equals "Channels" and that have a GroupID column. Every row
                    ' of each goes to SostituisciNomeGruppoInElemento, which changes only rows
                    ' whose list holds the old ID.
                    If Tabella.TableName.Contains("Calibration") Or Tabella.TableName = "Channels" Then
                        If Tabella.Columns.Contains("GroupID") Then
                            ' qui ho trovato una delle tabelle figlie della tabella Groups
                            For Each Ricordo As System.Data.DataRow In Tabella.Rows
                                SostituisciNomeGruppoInElemento(Ricordo, currentid, newid)
                            Next
                        End If
                    End If
                End If
            Next

            ' Children are renamed before the grid state is saved, and the Groups row itself is
            ' changed only after PushGridState, so ApplyAndPopGridState can restore the grid after
            ' the refresh below.
            CalibrationImporter.PushGridState(GROUP_DATAGRID)

            ' Only the first row with the old ID is renamed, and the change flag is raised only
            ' when such a row exists; UpdateChangeFlagAndRefresh runs either way.
            Dim Records As System.Data.DataRow() = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Select("ID='" & currentid & "'")
            If Records.Length > 0 Then
                Records(0).BeginEdit()   ' begin editing
                Records(0)("ID") = newid
                Records(0).EndEdit()   ' end editing
                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
            End If
            CalibrationImporter.UpdateChangeFlagAndRefresh()

            CalibrationImporter.ApplyAndPopGridState(GROUP_DATAGRID)
        End If
        m_InsideCambiagruppo = False
    End Sub

    ''' <summary>
    ''' Creates a group from an input box that accepts letters, digits, underscore and dot. The
    ''' answer is upper-cased; an empty answer or Cancel does nothing, and a name for which
    ''' IsValueAvailable returns True is refused with message 11. The new row gets its ID, its
    ''' VarNameL0 and VarNameL1 labels and Visible True, and Notes is left unset.
    ''' </summary>
    Private Sub NuovoGruppoToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Groups_Navigator_Aggiungi.Click
        Dim Resp As String
        Dim CancelPresed As Boolean

        Dim elementi() As String = {}
        Resp = Filtered_Gestione_InputBox(Generico.SharedVars, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, 2, elementi, "", "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_.", CancelPresed, False)
        Resp = Resp.ToUpper
        If Resp = "" Or CancelPresed Then Exit Sub
        Dim Filtro As String = "ID='" & Resp & "'"

        If CalibrationImporter.IsValueAvailable("Groups", Filtro, Resp, "") Then
            Dim elementi1() As String = {""}
            Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, vbOKOnly, 11, elementi1)
            Exit Sub
        End If

        ' NewRow gives a detached row with the table's schema; it joins the table only at
        ' Rows.Add, so the label lookups below do not see it.
        Dim ricordo As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").NewRow()

        ricordo("ID") = Resp
        Dim LL As String = ""
        ' Example: for "ENGINE.IDLE", an existing group "BASE.IDLE" with VarNameL0 "Idle" makes
        ' VarNameL0 "Idle"; when no group ends in "IDLE", the label is "ENGINE.IDLE" itself.
        LL = VarnameTraslatedAccordingtoID(Resp, 0)
        ricordo("VarNameL0") = LL

        LL = VarnameTraslatedAccordingtoID(Resp, 1)

        ricordo("VarNameL1") = LL
        ricordo("Visible") = True
        ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Rows.Add(ricordo)

        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
        CalibrationImporter.UpdateChangeFlagAndRefresh()

        CalibrationImporter.UpdateGroupButtons()
        CalibrationImporter.RefreshGroupGrids()

    End Sub

    ' ------------------------------------------------------------------
    ' Dato un identificativo del gruppo ne nrstituisce la traslazione qualora ve ne fosse qualcuno dello stesso livello 
    ' ------------------------------------------------------------------
    Private Function VarnameTraslatedAccordingtoID(ByVal groupid As String, ByVal langindex As Integer) As String
        ' Only the last dot-separated segment is compared, case-sensitively, with the last segment
        ' of each existing group ID in table order. The first match's label is returned; with no
        ' match or an empty table, groupid itself comes back.
        Dim parte() As String = Split(groupid, ".")
        Dim idOggetto As String = parte(parte.Count - 1)
        For iRicordo = 0 To ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Rows.Count - 1
            Dim FatherIdentifier As String = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Rows(iRicordo).Item("ID")
            Dim parte1() As String = Split(FatherIdentifier, ".")
            Dim idOggetto1 As String = parte1(parte1.Count - 1)
            If idOggetto1 = idOggetto Then
                ' Str puts a leading space before non-negative numbers, which Trim removes:
                ' langindex 1 gives " 1", then "1", so the column read is VarNameL1.
                Return ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Rows(iRicordo).Item("VarNameL" & Trim(Str(langindex)))
            End If
        Next
        Return groupid

    End Function

    ''' <summary>
    ''' Columns are made non-sortable so a header click does not sort the view;
    ''' GROUP_DATAGRID_ColumnHeaderMouseClick handles the click instead and reorders the table
    ''' itself after asking.
    ''' </summary>
    Private Sub GroupsControl_Load(ByVal m As System.Object, e As EventArgs) Handles Me.Load
        cerca.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT35", Nothing)
        ' 'setta l'aspetto della tabella dei grupi prima della scelta della lingua
        For Each colonna As DataGridViewColumn In GROUP_DATAGRID.Columns
            colonna.SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        SistemaAspettoTabellaGruppi()
    End Sub

    ''' <summary>
    ''' Orders and captions the VarNameL label columns. The selected language's column comes first
    ''' at DisplayIndex 1, then the other languages in index order, each with the language name in
    ''' brackets. When translations are collapsed, only the selected column stays visible and its
    ''' caption drops the language name. Example: languages IT, EN, DE with EN selected give
    ''' VarNameL1, VarNameL0 and VarNameL2 at display indexes 1, 2 and 3.
    ''' </summary>
    Public Sub SistemaAspettoTabellaGruppi()
        Dim indice As Integer = 0

        Dim colonna As New System.Windows.Forms.DataGridViewColumn

        ' -------------------------------------------------------------
        ' sistemo le colonne delle traduzioni
        Dim nomecampo As String = "VarNameL"
        ' The colon is stripped from the label text so it reads as a column header; for example,
        ' "Description:" becomes "Description".
        Dim testoang1 As String = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_DESCRIPTION", Nothing).Replace(":", "")
        If GROUP_DATAGRID.Columns.Contains(nomecampo & Trim(Str(Generico.SharedVars.extern_Selected_Language))) Then
            colonna = GROUP_DATAGRID.Columns(nomecampo & Trim(Str(Generico.SharedVars.extern_Selected_Language)))
            If Generico.SharedVars.extern_TraslationsAreCollapsed Then
                colonna.HeaderText = testoang1
            Else
                colonna.HeaderText = testoang1 & " (" & Generico.SharedVars.LanguageNames(Generico.SharedVars.extern_Selected_Language) & ")"
            End If
            colonna.Visible = True
            indice += 1
            colonna.DisplayIndex = indice
            CalibrationImporter.CopyColumnSettings(GROUP_DATAGRID.Columns(nomecampo & Trim(Str(Generico.SharedVars.extern_Selected_Language))), colonna)
        End If
        ' Columns missing from the grid are skipped without using up a display index, so the
        ' columns that are present stay consecutive.
        For i = 0 To UBound(Generico.SharedVars.LanguageNames)
            If i <> Generico.SharedVars.extern_Selected_Language Then
                If GROUP_DATAGRID.Columns.Contains(nomecampo & Trim(Str(i))) Then
                    colonna = GROUP_DATAGRID.Columns(nomecampo & Trim(Str(i)))
                    colonna.HeaderText = testoang1 & " (" & Generico.SharedVars.LanguageNames(i) & ")"
                    colonna.Visible = Not Generico.SharedVars.extern_TraslationsAreCollapsed
                    indice += 1
                    colonna.DisplayIndex = indice
                    CalibrationImporter.CopyColumnSettings(GROUP_DATAGRID.Columns(nomecampo & Trim(Str(i))), colonna)
                End If
            End If
        Next

        IxneLor.FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(GROUP_DATAGRID)
    End Sub

    Private Sub RICERCATO_Group_KeyDown(sender As Object, e As KeyEventArgs) Handles RICERCATO_Group.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter triggers the search with the box text, and CalibrationImporter moves
            ' GroupsNavigator to the matching row.
            CalibrationImporter.NavigateToMatchingRow(RICERCATO_Group.Text, GroupsNavigator)
        End If
    End Sub

    ''' <summary>
    ''' Writes the checkbox state into the Visible field of the group named in GROUP_ID. It shares
    ''' m_InsideCambiagruppo with the rename routine, so neither runs while the other is active, and
    ''' the flag is cleared on every exit.
    ''' </summary>
    Private Sub GROUP_VISIBLE_Validating(sender As Object, e As CancelEventArgs) Handles GROUP_VISIBLE.Validating
        If m_InsideCambiagruppo Then Exit Sub
        m_InsideCambiagruppo = True
        ' -------------------------------------------------
        Dim thisValue As Boolean = GROUP_VISIBLE.Checked

        '  Nel caso la textbox abbia il focus, è attivo lo scorrimento con i tasti freccia della RecordsTbl e si modifica il tasto ultimo  
        ' la casella viene aggiornata e ciò genera un'errata modifica del valore precedentemente modificatoper via dello scorrimento
        Dim newPosition As Integer
        Try
            newPosition = GroupsNavigator.BindingSource.Position
        Catch
            SuperDebugPrint("catch")
            m_InsideCambiagruppo = False
            Exit Sub
        End Try

        If newPosition >= 0 Then
            ' -------------------------------------------------
            ' nel caso il valore ottenuto non sia stato modificto allora esco dalla validating senza modificare nulla
            Dim oldvalue As Boolean = CType(GroupsNavigator.BindingSource.List.Item(newPosition), DataRowView).Row("Visible")
            ' The value is compared with the row at the navigator position; an unchanged value
            ' leaves the data and the change flag untouched.
            If thisValue = oldvalue Then
                m_InsideCambiagruppo = False
                Exit Sub
            End If

            Dim CurrentID As String = GROUP_ID.Text

            CalibrationImporter.PushGridState(GROUP_DATAGRID)

            ' The row to edit is found by the ID shown in GROUP_ID rather than by position. If no
            ' row has that ID nothing is written, yet the refresh and the state restore still run.
            Dim Records As System.Data.DataRow() = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Select("ID='" & CurrentID & "'")
            If Records.Length > 0 Then
                Records(0).BeginEdit()   ' begin editing
                Records(0)("Visible") = thisValue
                Records(0).EndEdit()   ' end editing
                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
            End If

            CalibrationImporter.UpdateChangeFlagAndRefresh()

            CalibrationImporter.ApplyAndPopGridState(GROUP_DATAGRID)
        End If

        m_InsideCambiagruppo = False
    End Sub

    Private Sub BUTTON_CHANGEGROUPNAME_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BUTTON_CHANGEGROUPNAME.Click
        ' necessito analisi di ambiguità qui per l'id di gruppo , letto dal label del campo l'ultimo dato committato nel navigatore dei dati, in caso di sovrapposizioni avviso e reimposto l'id analizzato nel campo del navigatore
        Dim elementi() As String = {}
        Dim CancelPresed As Boolean
        ' The input box starts with the current ID and accepts letters, digits, underscore and
        ' dot. The answer is upper-cased, so Cambia_Nome_id_Gruppi always receives capitals, and
        ' Cancel or an empty answer changes nothing.
        Dim Resp As String = Filtered_Gestione_InputBox(Generico.SharedVars, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, 21, elementi, GROUP_ID.Text, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_.", CancelPresed, False)
        Resp = Resp.ToUpper
        If CancelPresed Then Exit Sub
        If Resp = "" Then Exit Sub
        ' _____ CUORE DELLA ROUTINE
        Cambia_Nome_id_Gruppi(Resp)

        ' After the rename, the group grids are refreshed first, then the two object lists and the
        ' notes are rebuilt from the new state.
        CalibrationImporter.RefreshGroupGrids()

        Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
        Aggiorna_ListaOggettiCollegatiANessunGruppo()
        Aggiorna_Note()

        CalibrationImporter.UpdateGroupButtons()
    End Sub

    Private Sub GROUP_DATAGRID_Sorted(sender As Object, e As EventArgs) Handles GROUP_DATAGRID.Sorted
        ' Sorting can change the current row, so everything that depends on the selected group is
        ' rebuilt.
        Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
        Aggiorna_ListaOggettiCollegatiANessunGruppo()
        Aggiorna_Note()
        CalibrationImporter.UpdateGroupButtons()
    End Sub

    ''' <summary>
    ''' Makes sub-group names unambiguous. CheckIfSubGroupsNamesAreUnique returns True when nothing
    ''' conflicts and otherwise fills badvar. After a yes to message 231, which carries the conflict
    ''' count, each conflicting name is renamed in every group ID where it appears, and the check
    ''' repeats until it passes. Grid state is pushed first and restored at the end in every branch.
    ''' </summary>
    Private Sub Groups_navigator_Reorganize_Click(sender As Object, e As EventArgs) Handles Groups_navigator_Reorganize.Click
        CalibrationImporter.PushGridState(GROUP_DATAGRID)

        Dim badvar As New List(Of ECTDbClassLibrary.ASAPExportModule.IncompatibleDuplicateSubGroupIDClass)
        Dim NessunAmbiguo As Boolean = ECTDbClassLibrary.ASAPExportModule.CheckIfSubGroupsNamesAreUnique(Generico.SharedVars.extern_UltimoIndicelingua, ActiveDevice.CurrentDevice, badvar)
        If NessunAmbiguo Then
            Dim elementi() As String = {""}
            Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, vbOKOnly, 230, elementi)
        Else
            Dim elementi() As String = {badvar.Count.ToString}
            Dim resp As MsgBoxResult = Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, vbYesNo, 231, elementi)
            If resp = vbYes Then
                Do
                    For Each Duplicato As ECTDbClassLibrary.ASAPExportModule.IncompatibleDuplicateSubGroupIDClass In badvar
                        ' A duplicate whose referenced variable lists, descendants and labels are
                        ' all equal is left as it is; any difference triggers renaming.
                        If Not Duplicato.EqualReferencedVariableLists Or Not Duplicato.EqualDescendents Or Not Duplicato.EqualLabels Then
                            Dim radice As String = Duplicato.SubGroupNamePartUpperName
                            Dim Coinvolti As New List(Of String)
                            For Each Ricordo As System.Data.DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Select
                                Dim IdGruppo As String = Ricordo("ID")
                                ' Example for the name "X": "X", "A.X.B" and "A.X" are collected,
                                ' while "X.Y" and "A.XY" are not. Descendants such as "X.Y" are
                                ' still renamed, by RepairAmbiguousSubGroupID, which handles
                                ' everything under a collected ID.
                                If IdGruppo = Duplicato.SubGroupNamePartUpperName Or IdGruppo.Contains("." & Duplicato.SubGroupNamePartUpperName & ".") Or IdGruppo.EndsWith("." & Duplicato.SubGroupNamePartUpperName) Then
                                    Coinvolti.Add(IdGruppo)
                                End If
                            Next
                            For Each IdDaCambiare As String In Coinvolti
                                Dim parti As List(Of String) = IdDaCambiare.Split("."c).ToList
                                Dim parent As String = ""
                                Dim posizione As Integer
                                Dim nuovaradice As String
                                ' Every collected ID contains radice as a whole segment, so the
                                ' loop always stops at its first occurrence, and parent is the
                                ' segment before it when there is one.
                                For posizione = 0 To parti.Count - 1
                                    If parti(posizione) = radice Then
                                        If posizione > 0 Then parent = parti(posizione - 1)
                                        Exit For
                                    End If
                                Next
                                ' Example: in "A.X" the new name is "A_X", while a top-level "X"
                                ' becomes "Root_X".
                                nuovaradice = radice
                                If parent <> "" Then
                                    nuovaradice = parent & "_" & radice
                                Else
                                    nuovaradice = "Root_" & radice
                                End If
                                RepairAmbiguousSubGroupID(IdDaCambiare, posizione, radice, nuovaradice)
                            Next
                        End If
                    Next
                    ' badvar is replaced with a fresh list before each repeated check, since the
                    ' check fills the list it is given.
                    badvar = New List(Of ECTDbClassLibrary.ASAPExportModule.IncompatibleDuplicateSubGroupIDClass)
                Loop Until ECTDbClassLibrary.ASAPExportModule.CheckIfSubGroupsNamesAreUnique(Generico.SharedVars.extern_UltimoIndicelingua, ActiveDevice.CurrentDevice, badvar)

            End If

        End If

        CalibrationImporter.UpdateChangeFlagAndRefresh()
        CalibrationImporter.ApplyAndPopGridState(GROUP_DATAGRID)
    End Sub

    ''' <summary>
    ''' Renames one ID segment in a group and in all its descendants. For each group equal to
    ''' IdDaCambiare, or starting with it plus a dot, the segments before PosizioneDaConsiderare are
    ''' kept, the segment there becomes nuovaradice, and the rest is kept as the tail. Example:
    ''' "A.X.Y" with position 1 and "A_X" becomes "A.A_X.Y". Child GroupID lists are rewritten
    ''' before the Groups row, as in Cambia_Nome_id_Gruppi.
    ''' </summary>
    Private Sub RepairAmbiguousSubGroupID(ByVal IdDaCambiare As String, ByVal PosizioneDaConsiderare As Integer, ByVal radice As String, ByVal nuovaradice As String)
        ' Select returns an array, so renaming rows inside the loop does not disturb the
        ' iteration.
        For Each Ricordo As System.Data.DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Select
            Dim vecchioid As String = Ricordo("ID")
            Dim nuovoid As String = ""
            ' The dot keeps "A.XY" from being taken as a descendant of "A.X".
            If vecchioid.StartsWith(IdDaCambiare & ".") Or vecchioid = IdDaCambiare Then
                Dim parti As List(Of String) = vecchioid.Split("."c).ToList
                Dim coda As String = ""
                For i = PosizioneDaConsiderare + 1 To parti.Count - 1
                    If coda = "" Then
                        coda = parti(i)
                    Else
                        coda = coda & "." & parti(i)
                    End If
                Next
                Dim suffisso As String = ""
                Dim contatore As Integer = 0
                ' A numeric suffix is added until IsValueAvailable returns False: "A.A_X.Y", then
                ' "A.A_X_1.Y", "A.A_X_2.Y" and so on. Str's leading space is trimmed, so counter 1
                ' gives "_1".
                Do
                    Dim composizione As New List(Of String)
                    For j = 0 To PosizioneDaConsiderare - 1
                        composizione.Add(parti(j))
                    Next
                    composizione.Add(nuovaradice & suffisso)
                    composizione.Add(coda)
                    ' For the group itself the tail is empty, so Join gives "A.A_X." and trimming
                    ' the trailing dot leaves "A.A_X".
                    nuovoid = Join(composizione.ToArray, ".").Trim("."c)
                    Dim Filtro As String = "ID='" & nuovoid & "'"
                    If Not CalibrationImporter.IsValueAvailable("Groups", Filtro, nuovoid, vecchioid) Then
                        Exit Do
                    End If
                    contatore += 1
                    suffisso = "_" & Trim(Str(contatore))
                Loop

                For Each Tabella As System.Data.DataTable In ActiveDevice.CurrentDevice.DeviceDataSet.Tables
                    If Tabella.TableName <> "Groups" Then
                        If Tabella.TableName.Contains("Calibration") Or Tabella.TableName = "Channels" Then
                            If Tabella.Columns.Contains("GroupID") Then
                                For Each Figlio As System.Data.DataRow In Tabella.Rows
                                    SostituisciNomeGruppoInElemento(Figlio, vecchioid, nuovoid)
                                Next
                            End If
                        End If
                    End If
                Next

                ' Only the first row with the old ID is updated, and the change flag is raised
                ' only when such a row exists.
                Dim Records As System.Data.DataRow() = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Select("ID='" & vecchioid & "'")
                If Records.Length > 0 Then
                    Records(0).BeginEdit()   ' begin editing
                    Records(0)("ID") = nuovoid
                    Records(0).EndEdit()   ' end editing
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes every group for which ZenbeDor.EsistonoOggettiCollegatiAQuestoGruppoRadice returns
    ''' False, showing a wait cursor meanwhile. Passes over the table repeat until one deletes
    ''' nothing. Each deletion is accepted at once and logged on a new line of
    ''' ModificaInizialeContenuto_string as "Groups Delete" followed by the ID. The refreshes
    ''' afterwards rebuild the grids, lists and notes.
    ''' </summary>
    Private Sub Groups_Navigator_EliminaInutilizzati_Click(sender As Object, e As EventArgs) Handles Groups_Navigator_EliminaInutilizzati.Click
        Cursor = Cursors.WaitCursor
        ' Accepting pending changes first means each later Delete plus AcceptChanges commits just
        ' that removal; this call also commits every other pending change in the data set.
        ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()
        Dim eliminato As Boolean
        Do
            eliminato = False
            ' Select takes a snapshot array, so deleting rows while iterating it is allowed, and a
            ' deleted and accepted row is detached from the table.
            For Each Ricordo As System.Data.DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Select
                Dim GroupID As String = Ricordo("ID")
                If Not ZenbeDor.EsistonoOggettiCollegatiAQuestoGruppoRadice(ActiveDevice.CurrentDevice.DeviceDataSet, GroupID) Then
                    Ricordo.Delete()
                    ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                    ActiveDevice.CurrentDevice.ModificaInizialeContenuto = True
                    ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string = ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string & vbCrLf & "Groups Delete " & GroupID
                    eliminato = True
                End If
            Next
        Loop Until eliminato = False

        CalibrationImporter.UpdateChangeFlagAndRefresh()
        CalibrationImporter.UpdateGroupButtons()
        CalibrationImporter.RefreshGroupGrids()
        Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
        Aggiorna_ListaOggettiCollegatiANessunGruppo()
        Aggiorna_Note()
        CalibrationImporter.UpdateGroupButtons()
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Re-entry guard shared by Cambia_Nome_id_Gruppi and GROUP_VISIBLE_Validating: it is set on
    ''' entry and cleared on each exit, and while it is True the other routine returns at once.
    ''' </summary>
    Private m_InsideCambiagruppo As Boolean

    ''' <summary>
    ''' When the control becomes visible, all group columns size to their content and the dependent
    ''' lists and notes are rebuilt. The grid refreshed is the one on the groups control held by
    ''' ControlRegistry.
    ''' </summary>
    Private Sub GroupsControl_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Visible Then
            GROUP_DATAGRID.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            For Each colonna As DataGridViewColumn In GROUP_DATAGRID.Columns
                colonna.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            Next
            ControlRegistry.GetGroups().GROUP_DATAGRID.Refresh()
            Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
            Aggiorna_ListaOggettiCollegatiANessunGruppo()
            Aggiorna_Note()
            CalibrationImporter.UpdateGroupButtons()
        End If
    End Sub

    ''' <summary>
    ''' Opens the editor tab for the object in Lista's current row and moves that tab's navigator to
    ''' the first row whose address equals the Offset cell: TabAdr for Channels, OffsetByte for the
    ''' calibration tables. Only the address is compared, not the descriptor. Example: TableName
    ''' "CalibrationMaps" with Offset 256 selects the calibrations tab, its maps page, and the first
    ''' maps row with OffsetByte 256.
    ''' </summary>
    Public Sub AttivaOggetto(Lista As DataGridView)
        If Lista.Rows.Count = 0 Then Exit Sub
        If Lista.CurrentRow Is Nothing Then Exit Sub

        ' A gray current cell marks an object of another descriptor, which is not navigated to;
        ' GroupRelatedObjectsList paints this color on each cell.
        If Lista.CurrentCell.Style.BackColor = Color.Gray Then
            Exit Sub
        End If

        Dim offset As Integer = Lista.CurrentRow.Cells("Offset").Value '  gruppo selezionato con tutte le caratterisriche

        If Lista.Rows.Count > 0 AndAlso Lista.CurrentCell.RowIndex >= 0 Then
            Select Case CStr(Lista.CurrentRow.Cells("TableName").Value)
                Case "Channels"
                    EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = EditorStartup.CurrentDescriptor.MainTabs.TabPages.Item("TabPageChannels")
                    For k = 0 To ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Count - 1
                        Dim recordik As DataRow = CType(ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Item(k), DataRowView).Row
                        Dim coffset As Integer = recordik("TabAdr")
                        If coffset = offset Then
                            ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Position = k
                            Exit For
                        End If
                    Next

                Case "CalibrationValues"
                    EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = EditorStartup.CurrentDescriptor.MainTabs.TabPages.Item("TabPageCalibrations")
                    EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages.Item("TabPageCalibrationValues")
                    For k = 0 To ControlRegistry.GetValues().Values_Navigator.BindingSource.Count - 1
                        Dim recordik As DataRow = CType(ControlRegistry.GetValues().Values_Navigator.BindingSource.List.Item(k), DataRowView).Row
                        Dim coffset As Integer = recordik("OffsetByte")
                        If coffset = offset Then
                            ControlRegistry.GetValues().Values_Navigator.BindingSource.Position = k
                            Exit For
                        End If
                    Next

                Case "CalibrationCurves"
                    EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = EditorStartup.CurrentDescriptor.MainTabs.TabPages.Item("TabPageCalibrations")
                    EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages.Item("TabPageCalibrationCurves")
                    For k = 0 To ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Count - 1
                        Dim recordik As DataRow = CType(ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.List.Item(k), DataRowView).Row
                        Dim coffset As Integer = recordik("OffsetByte")
                        If coffset = offset Then
                            ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Position = k
                            Exit For
                        End If
                    Next

                Case "CalibrationMaps"
                    EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = EditorStartup.CurrentDescriptor.MainTabs.TabPages.Item("TabPageCalibrations")
                    EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages.Item("TabPageCalibrationMaps")
                    For k = 0 To ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Count - 1
                        Dim recordik As DataRow = CType(ControlRegistry.GetMapsMain().MyNavigator.BindingSource.List.Item(k), DataRowView).Row
                        Dim coffset As Integer = recordik("OffsetByte")
                        If coffset = offset Then
                            ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Position = k
                            Exit For
                        End If
                    Next

                Case "CalibrationCuboids"
                    EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = EditorStartup.CurrentDescriptor.MainTabs.TabPages.Item("TabPageCalibrations")
                    EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages.Item("TabPageCalibrationCuboids")
                    For k = 0 To ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Count - 1
                        Dim recordik As DataRow = CType(ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.List.Item(k), DataRowView).Row
                        Dim coffset As Integer = recordik("OffsetByte")
                        If coffset = offset Then
                            ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Position = k
                            Exit For
                        End If
                    Next
                ' The shared-axes page can be missing from the inner tab control. TabPages.Item
                ' then returns Nothing, and only the calibrations tab is selected.
                Case "CalibrationSharedAxes"
                    EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = EditorStartup.CurrentDescriptor.MainTabs.TabPages.Item("TabPageCalibrations")
                    '
                    ' se i parametri di visualizzazione non hanno l'oggetto sharedaxis allora non ha senso cercare le shared axis in nessun modo, nemmeno va cariato lo shared axis control
                    If Not EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages.Item("TabPageCalibrationSharedAxes") Is Nothing Then
                        EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages.Item("TabPageCalibrationSharedAxes")
                        For k = 0 To ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Count - 1
                            Dim recordik As DataRow = CType(ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.List.Item(k), DataRowView).Row
                            Dim coffset As Integer = recordik("OffsetByte")
                            If coffset = offset Then
                                ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Position = k
                                Exit For
                            End If
                        Next
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' In these handlers the sender is the grid itself.
    ''' </summary>
    Private Sub GroupFreeObjectsList_DoubleClick(sender As Object, e As EventArgs) Handles GroupFreeObjectsList.DoubleClick
        AttivaOggetto(sender)

    End Sub

    Private Sub GroupFreeObjectsList_KeyDown(sender As Object, e As KeyEventArgs) Handles GroupFreeObjectsList.KeyDown
        If e.KeyCode = Keys.Enter Then
            AttivaOggetto(sender)
        End If
    End Sub

    Private Sub GroupRelatedObjectsList_DoubleClick(sender As Object, e As EventArgs) Handles GroupRelatedObjectsList.DoubleClick
        AttivaOggetto(sender)
    End Sub

    Private Sub GroupRelatedObjectsList_KeyDown(sender As Object, e As KeyEventArgs) Handles GroupRelatedObjectsList.KeyDown
        If e.KeyCode = Keys.Enter Then
            AttivaOggetto(sender)
        End If
    End Sub

    ''' <summary>
    ''' On a right-click with a selection, the context menu is rebuilt with one "move to group"
    ''' entry whose sub-items are the IDs of all other groups in GROUP_DATAGRID. Choosing one calls
    ''' Spostaingruppo_GroupRelatedObjectsList_Click, which moves the selected objects out of the
    ''' current group into the chosen one.
    ''' </summary>
    Private Sub GroupRelatedObjectsList_MouseDown(sender As Object, e As MouseEventArgs) Handles GroupRelatedObjectsList.MouseDown
        If e.Button = MouseButtons.Right Then
            If ControlRegistry.EditorFlagGroupsBound Then
                If GroupsNavigator IsNot Nothing Then
                    If GroupsNavigator.BindingSource IsNot Nothing Then
                        If GroupRelatedObjectsList.SelectedCells.Count > 0 Then
                            ContextMenuStrip1.Items.Clear()
                            Dim ImpostaGruppoToolStripMenuItem As New ToolStripMenuItem(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "MENU_MOVEITEMTOGROUP", Nothing))
                            ContextMenuStrip1.Items.Add(ImpostaGruppoToolStripMenuItem)
                            Dim ricordo As DataRow = CType(GroupsNavigator.BindingSource.Current, DataRowView).Row
                            Dim GroupID As String = ricordo("ID")
                            For i = 0 To GROUP_DATAGRID.RowCount - 1
                                Dim AltroGroupId As String = GROUP_DATAGRID.Rows(i).Cells("ID").Value.ToString
                                If AltroGroupId <> GroupID Then
                                    ImpostaGruppoToolStripMenuItem.DropDownItems.Add(AltroGroupId, Nothing, AddressOf Me.Spostaingruppo_GroupRelatedObjectsList_Click)
                                End If

                            Next

                            ContextMenuStrip1.Show(sender, e.X, e.Y)
                        End If
                    End If
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds the current group to each object selected in GroupFreeObjectsList. All selections are
    ''' processed before the lists are rebuilt, since the rebuild would drop them. Channels are
    ''' matched by TabAdr alone, and calibration rows by CalibrationTypeID equal to the Descriptor
    ''' cell plus OffsetByte equal to Offset; only the first match changes. Shared-axis objects have
    ''' no case here and stay unassigned.
    ''' </summary>
    Public Sub Spostaingruppocorrente_Click(sender As Object, e As EventArgs)

        ' ricavo l'identificativo del gruppo principale
        Dim newPosition As Integer
        Try
            newPosition = GroupsNavigator.BindingSource.Position
        Catch
            ' If the position cannot be read, nothing is moved.
            Exit Sub
        End Try
        Dim NomeGruppoPrincipale = CType(GroupsNavigator.BindingSource.List.Item(newPosition), DataRowView).Row("ID").ToString
        ' estrapolo gli oggetti prima di distruggere le loro coordinate di selezione con l'aggiornametto della lista
        For Each cella As DataGridViewCell In GroupFreeObjectsList.SelectedCells
            Dim indice As Integer = cella.RowIndex
            Dim selected_numvar As String = GroupFreeObjectsList.Rows(indice).Cells("Descriptor").Value.ToString
            Dim CurrentOffset As Integer = GroupFreeObjectsList.Rows(indice).Cells("Offset").Value
            Dim currentTipoScenario As String = GroupFreeObjectsList.Rows(indice).Cells("TableName").Value.ToString
            Select Case currentTipoScenario
                Case "Channels"
                    Dim allrd() As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Select
                    For k = 0 To allrd.Length - 1
                        Dim ricordo As DataRow = allrd(k)
                        Dim coffset As Integer = ricordo("TabAdr")
                        If coffset = CurrentOffset Then
                            AggiungiNomeGruppoInElemento(ricordo, NomeGruppoPrincipale)
                            Exit For
                        End If
                    Next
                Case "CalibrationValues"
                    Dim allrd() As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID='" & selected_numvar & "'")
                    For k = 0 To allrd.Length - 1
                        Dim ricordo As DataRow = allrd(k)
                        Dim coffset As Integer = ricordo("OffsetByte")
                        If coffset = CurrentOffset Then
                            AggiungiNomeGruppoInElemento(ricordo, NomeGruppoPrincipale)
                            Exit For
                        End If
                    Next

                Case "CalibrationCurves"
                    Dim allrd() As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCurves").Select("CalibrationTypeID='" & selected_numvar & "'")
                    For k = 0 To allrd.Length - 1
                        Dim ricordo As DataRow = allrd(k)
                        Dim coffset As Integer = ricordo("OffsetByte")
                        If coffset = CurrentOffset Then
                            AggiungiNomeGruppoInElemento(ricordo, NomeGruppoPrincipale)
                            Exit For
                        End If
                    Next
                Case "CalibrationMaps"

                    Dim allrd() As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationMaps").Select("CalibrationTypeID='" & selected_numvar & "'")

                    For k = 0 To allrd.Length - 1
                        Dim ricordo As DataRow = allrd(k)
                        Dim coffset As Integer = ricordo("OffsetByte")
                        If coffset = CurrentOffset Then
                            AggiungiNomeGruppoInElemento(ricordo, NomeGruppoPrincipale)
                            Exit For
                        End If
                    Next
                Case "CalibrationCuboids"
                    Dim allrd() As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCuboids").Select("CalibrationTypeID='" & selected_numvar & "'")
                    For k = 0 To allrd.Length - 1
                        Dim ricordo As DataRow = allrd(k)
                        Dim coffset As Integer = ricordo("OffsetByte")
                        If coffset = CurrentOffset Then
                            AggiungiNomeGruppoInElemento(ricordo, NomeGruppoPrincipale)
                            Exit For
                        End If
                    Next
            End Select
        Next

        Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
        Aggiorna_ListaOggettiCollegatiANessunGruppo()
        Aggiorna_Note()

        CalibrationImporter.UpdateChangeFlagAndRefresh()

    End Sub

    Public Sub Spostaingruppo_GroupRelatedObjectsList_Click(sender As Object, e As EventArgs)
        ' The menu item's text is the target group ID, as set when the context menu was built.
        Dim NuovoId As String = CType(sender, ToolStripMenuItem).Text
        Spostaingruppo_Click(GroupRelatedObjectsList, NuovoId)
    End Sub

    Public Sub Spostaingruppo_GroupFreeObjectsList_Click(sender As Object, e As EventArgs)
        Dim NuovoId As String = CType(sender, ToolStripMenuItem).Text
        Spostaingruppo_Click(GroupFreeObjectsList, NuovoId)
    End Sub

    ''' <summary>
    ''' Moves or assigns the objects in Lista's selected rows to Nuovogruppo. For rows from
    ''' GroupRelatedObjectsList, the current group is replaced by the new one in the object's
    ''' GroupID; for rows from GroupFreeObjectsList, the new group is appended. Example: GroupID
    ''' "A;B" with current group "A" and target "C" becomes "C;B" from the related list, or "A;B;C"
    ''' from the unassigned list. Only whole selected rows count, not single cells.
    ''' </summary>
    Public Sub Spostaingruppo_Click(ByVal Lista As DataGridView, ByVal Nuovogruppo As String)
        If Nuovogruppo = "" Then
            Exit Sub
        End If
        ' ricavo l'identificativo del gruppo principale
        Dim newPosition As Integer
        Try
            newPosition = GroupsNavigator.BindingSource.Position
        Catch
            Exit Sub
        End Try
        Dim NomeGruppoPrincipale = CType(GroupsNavigator.BindingSource.List.Item(newPosition), DataRowView).Row("ID").ToString
        ' estrapolo gli oggetti prima di distruggere le loro coordinate di selezione con l'aggiornametto della lista
        For Each cella As DataGridViewRow In Lista.SelectedRows
            Dim indice As Integer = cella.Index
            Dim selected_numvar As String = Lista.Rows(indice).Cells("Descriptor").Value.ToString
            Dim CurrentOffset As Integer = Lista.Rows(indice).Cells("Offset").Value
            Dim currentTipoScenario As String = Lista.Rows(indice).Cells("TableName").Value.ToString
            Select Case currentTipoScenario
                Case "Channels"
                    Dim allrd() As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Select
                    For k = 0 To allrd.Length - 1
                        Dim ricordo As DataRow = allrd(k)
                        Dim coffset As Integer = ricordo("TabAdr")
                        If coffset = CurrentOffset Then
                            ' The two grids are told apart by Name, so they must keep different
                            ' names.
                            If Lista.Name = GroupRelatedObjectsList.Name Then
                                SostituisciNomeGruppoInElemento(ricordo, NomeGruppoPrincipale, Nuovogruppo)
                            ElseIf Lista.Name = GroupFreeObjectsList.Name Then
                                AggiungiNomeGruppoInElemento(ricordo, Nuovogruppo)
                            End If
                            Exit For
                        End If
                    Next
                Case "CalibrationValues"
                    Dim allrd() As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID='" & selected_numvar & "'")
                    For k = 0 To allrd.Length - 1
                        Dim ricordo As DataRow = allrd(k)
                        Dim coffset As Integer = ricordo("OffsetByte")
                        If coffset = CurrentOffset Then
                            If Lista.Name = GroupRelatedObjectsList.Name Then
                                SostituisciNomeGruppoInElemento(ricordo, NomeGruppoPrincipale, Nuovogruppo)
                            ElseIf Lista.Name = GroupFreeObjectsList.Name Then
                                AggiungiNomeGruppoInElemento(ricordo, Nuovogruppo)
                            End If

                            Exit For
                        End If
                    Next

                Case "CalibrationCurves"
                    Dim allrd() As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCurves").Select("CalibrationTypeID='" & selected_numvar & "'")
                    For k = 0 To allrd.Length - 1
                        Dim ricordo As DataRow = allrd(k)
                        Dim coffset As Integer = ricordo("OffsetByte")
                        If coffset = CurrentOffset Then
                            If Lista.Name = GroupRelatedObjectsList.Name Then
                                SostituisciNomeGruppoInElemento(ricordo, NomeGruppoPrincipale, Nuovogruppo)
                            ElseIf Lista.Name = GroupFreeObjectsList.Name Then
                                AggiungiNomeGruppoInElemento(ricordo, Nuovogruppo)
                            End If
                            Exit For
                        End If
                    Next
                Case "CalibrationMaps"

                    Dim allrd() As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationMaps").Select("CalibrationTypeID='" & selected_numvar & "'")

                    For k = 0 To allrd.Length - 1
                        Dim ricordo As DataRow = allrd(k)
                        Dim coffset As Integer = ricordo("OffsetByte")
                        If coffset = CurrentOffset Then
                            If Lista.Name = GroupRelatedObjectsList.Name Then
                                SostituisciNomeGruppoInElemento(ricordo, NomeGruppoPrincipale, Nuovogruppo)
                            ElseIf Lista.Name = GroupFreeObjectsList.Name Then
                                AggiungiNomeGruppoInElemento(ricordo, Nuovogruppo)
                            End If
                            Exit For
                        End If
                    Next
                Case "CalibrationCuboids"
                    Dim allrd() As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCuboids").Select("CalibrationTypeID='" & selected_numvar & "'")
                    For k = 0 To allrd.Length - 1
                        Dim ricordo As DataRow = allrd(k)
                        Dim coffset As Integer = ricordo("OffsetByte")
                        If coffset = CurrentOffset Then
                            If Lista.Name = GroupRelatedObjectsList.Name Then
                                SostituisciNomeGruppoInElemento(ricordo, NomeGruppoPrincipale, Nuovogruppo)
                            ElseIf Lista.Name = GroupFreeObjectsList.Name Then
                                AggiungiNomeGruppoInElemento(ricordo, Nuovogruppo)
                            End If
                            Exit For
                        End If
                    Next
            End Select
        Next

        Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
        Aggiorna_ListaOggettiCollegatiANessunGruppo()
        Aggiorna_Note()

        CalibrationImporter.UpdateChangeFlagAndRefresh()

    End Sub

    ''' <summary>
    ''' Appends a group ID to the object's semicolon-separated GroupID. The stored value is
    ''' upper-cased first, and an ID already present leaves the row and the change flag untouched.
    ''' Examples: "A;B" plus "C" gives "A;B;C"; DBNull or empty plus "C" gives "C"; "A;B" plus "B"
    ''' stays "A;B". The whole list is written back in upper case.
    ''' </summary>
    Public Sub AggiungiNomeGruppoInElemento(ByRef ricordo As DataRow, NuovoID As String)
        Dim GoGroupArray() As String
        Dim GoGroupStr = If(IsDBNull(ricordo("GroupID")), "", CType(ricordo("GroupID"), String).ToUpper)

        If GoGroupStr <> "" Then
            GoGroupArray = Split(GoGroupStr, ";")
            For k As Integer = 0 To UBound(GoGroupArray)
                If GoGroupArray(k) = NuovoID Then
                    Exit Sub
                End If
            Next
            ' ReDim Preserve grows the array by one slot, which the next line fills.
            ReDim Preserve GoGroupArray(GoGroupArray.Length + 1 - 1)
        Else
            ReDim GoGroupArray(0)
        End If
        GoGroupArray(UBound(GoGroupArray)) = NuovoID.ToUpper
        ricordo.BeginEdit()   ' begin editing
        Dim Resp As String = Join(GoGroupArray, ";")
        ricordo("GroupID") = Resp.ToUpper
        ricordo.EndEdit()   ' end editing
        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
    End Sub

    ''' <summary>
    ''' Replaces the first GroupID entry equal to VecchioID with NuovoID in upper case, leaving
    ''' later duplicates in place. The stored list is upper-cased before comparing, so VecchioID
    ''' must be upper-case to match. Example: "A;B;A" with "A" changed to "C" gives "C;B;A". With no
    ''' match, the row and the change flag are untouched.
    ''' </summary>
    Public Sub SostituisciNomeGruppoInElemento(ByRef ricordo As DataRow, VecchioID As String, NuovoID As String)
        Dim Flag As Boolean = False
        Dim OggettoAppartCorrenteGroupId As String = ""
        If IsDBNull(ricordo("GroupID")) Then
            OggettoAppartCorrenteGroupId = ""
        Else
            OggettoAppartCorrenteGroupId = CType(ricordo("GroupID"), String).ToUpper
        End If

        Dim GoGroupArray() As String = Split(OggettoAppartCorrenteGroupId, ";")
        For i As Integer = 0 To UBound(GoGroupArray)
            If GoGroupArray(i) = VecchioID Then
                GoGroupArray(i) = NuovoID.ToUpper
                Flag = True
                Exit For
            End If
        Next
        If Flag Then
            ricordo.BeginEdit()   ' begin editing
            Dim Resp As String = Join(GoGroupArray, ";")
            ricordo("GroupID") = Resp.ToUpper
            ricordo.EndEdit()   ' end editing
            ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
        End If

    End Sub

    ''' <summary>
    ''' A header click asks for confirmation with message 5, naming the column header. On yes, the
    ''' descriptor form is disabled and ShowDetails is set while ScambiaRecord reorders the "Groups"
    ''' table by the column's DataPropertyName, and both are reset afterwards. With no rows, nothing
    ''' happens.
    ''' </summary>
    Private Sub GROUP_DATAGRID_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles GROUP_DATAGRID.ColumnHeaderMouseClick

        ' TRADUZIONI ALL'ORDINATORE DI DATAGRID

        If GROUP_DATAGRID.Rows.Count = 0 Then Exit Sub
        Dim cc As Integer = e.ColumnIndex

        Dim prchusu As String = GROUP_DATAGRID.Columns(cc).DataPropertyName

        Dim elementi(0) As String
        elementi(0) = GROUP_DATAGRID.Columns(cc).HeaderText

        Dim resp As MsgBoxResult = Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, vbYesNo, 5, elementi)
        If resp = vbNo Then Exit Sub

        EditorStartup.CurrentDescriptor.Enabled = False
        CalibrationImporter.ShowDetails = True

        ScambiaRecord(prchusu)

        CalibrationImporter.ShowDetails = False
        EditorStartup.CurrentDescriptor.Enabled = True

    End Sub

    ''' <summary>
    ''' Reorders the "Groups" rows themselves rather than just a view. SortDataTable is applied
    ''' ascending on the chosen column to a copy of the table, the live table is cleared and
    ''' refilled from that copy through CopyTables, and DefaultView.Sort is set to the same column.
    ''' The groups are then rebound with BindGroups, the columns autosized, and the lists, notes and
    ''' buttons rebuilt.
    ''' </summary>
    Private Sub ScambiaRecord(ByVal prchusu As String)

        ' ---------------------------------------------
        ' spunto a sinistra
        Dim filedbDataSet1 As DataTable = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Copy


        LandaVik.DataSetUtilitiesModule.CopyTables(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups"), filedbDataSet1, "")
        LandaVik.DataSetUtilitiesModule.SortDataTable(filedbDataSet1, prchusu, " ASC")
        ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Clear()
        LandaVik.DataSetUtilitiesModule.CopyTables(filedbDataSet1, ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups"), "")
        ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").DefaultView.Sort = prchusu

        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

        CalibrationImporter.DoNothing()
        CalibrationImporter.UpdateChangeFlagAndRefresh()
        CalibrationImporter.BindGroups()
        GROUP_DATAGRID.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

        For Each colonna As DataGridViewColumn In GROUP_DATAGRID.Columns
            colonna.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
        Next
        ControlRegistry.GetGroups().GROUP_DATAGRID.Refresh()
        Aggiorna_ListaOggettiCollegatiAQuestoGruppo()
        Aggiorna_ListaOggettiCollegatiANessunGruppo()
        Aggiorna_Note()

        CalibrationImporter.UpdateGroupButtons()

    End Sub

    ''' <summary>
    ''' Right-click menu for unassigned objects. The first entry adds the selected objects to the
    ''' current group through Spostaingruppocorrente_Click. The "move to group" submenu lists every
    ''' other group ID and appends the chosen one through Spostaingruppo_GroupFreeObjectsList_Click.
    ''' The menu is cleared and rebuilt each time.
    ''' </summary>
    Private Sub GroupFreeObjectsList_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GroupFreeObjectsList.MouseDown

        If e.Button = MouseButtons.Right Then
            If ControlRegistry.EditorFlagGroupsBound Then
                If GroupsNavigator IsNot Nothing Then
                    If GroupsNavigator.BindingSource IsNot Nothing Then
                        If GroupFreeObjectsList.SelectedCells.Count > 0 Then
                            ContextMenuStrip1.Items.Clear()
                            ContextMenuStrip1.Items.Add(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "MENU_MOVEITEMTOCURRENTGROUP", Nothing), Nothing, AddressOf Me.Spostaingruppocorrente_Click)
                            Dim ImpostaGruppoToolStripMenuItem As New ToolStripMenuItem(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "MENU_MOVEITEMTOGROUP", Nothing))
                            ContextMenuStrip1.Items.Add(ImpostaGruppoToolStripMenuItem)
                            Dim ricordo As DataRow = CType(GroupsNavigator.BindingSource.Current, DataRowView).Row
                            Dim GroupID As String = ricordo("ID")
                            For i = 0 To GROUP_DATAGRID.RowCount - 1
                                Dim AltroGroupId As String = GROUP_DATAGRID.Rows(i).Cells("ID").Value.ToString
                                If AltroGroupId <> GroupID Then
                                    ImpostaGruppoToolStripMenuItem.DropDownItems.Add(AltroGroupId, Nothing, AddressOf Me.Spostaingruppo_GroupFreeObjectsList_Click)

                                End If

                            Next

                            ContextMenuStrip1.Show(sender, e.X, e.Y)
                        End If
                    End If
                End If

            End If
        End If

    End Sub

    Private Sub NotesControl_LostFocus(sender As Object, e As EventArgs) Handles NotesControl.LostFocus

        ' Commits the text to the current group row only while groups are bound, controls are not
        ' being filled, and the box is enabled.
        If ControlRegistry.EditorFlagGroupsBound Then
            If Not ControlRegistry.EditorFlagFillingControls Then
                If CType(sender, TextBox).Enabled Then
                    Dim ricordo As DataRow = CType(GroupsNavigator.BindingSource.Current, DataRowView).Row
                    Dim text As TextBox = sender
                    ' LostFocus and Enter commit with the fifth argument False, and TextChanged
                    ' with True. KeyDown is not gated by EditorFlagFillingControls.
                    CalibrationImporter.BindTextBoxValue(ricordo, text, False, "", False, False)
                End If
            End If

        End If
    End Sub

    Private Sub NotesControl_TextChanged(sender As Object, e As EventArgs) Handles NotesControl.TextChanged

        If ControlRegistry.EditorFlagGroupsBound Then
            If Not ControlRegistry.EditorFlagFillingControls Then
                If CType(sender, TextBox).Enabled Then
                    ' Aggiorna_Note sets NotesControl.Text, which also raises this event, so that
                    ' path reaches BindTextBoxValue unless EditorFlagFillingControls is set at the
                    ' time.
                    Dim ricordo As DataRow = CType(GroupsNavigator.BindingSource.Current, DataRowView).Row
                    Dim text As TextBox = sender
                    CalibrationImporter.BindTextBoxValue(ricordo, text, False, "", True, False)
                End If
            End If

        End If
    End Sub

    Private Sub NotesControl_KeyDown(sender As Object, e As KeyEventArgs) Handles NotesControl.KeyDown

        If ControlRegistry.EditorFlagGroupsBound Then
            If CType(sender, TextBox).Enabled Then
                ' Enter commits the text to the current group row, as LostFocus does.
                If e.KeyCode = Keys.Enter Then

                    Dim ricordo As DataRow = CType(GroupsNavigator.BindingSource.Current, DataRowView).Row

                    Dim text As TextBox = sender
                    CalibrationImporter.BindTextBoxValue(ricordo, text, False, "", False, False)
                End If
            End If


        End If
    End Sub

End Class
End Namespace
