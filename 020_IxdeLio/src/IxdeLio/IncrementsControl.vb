' Edits the active device's Increments table through a panel bound to a navigator. Users can add,
' rename, delete and bulk-delete unused increment rows, edit each row's four step values and its
' algebraic/percentage type, and see which objects refer to the current increment. The navigator's
' BindingSource is the shared cursor: most handlers read its current row, change the device
' DataSet, set the device's LogicallyDeclaredChangeFlag and then call
' CalibrationImporter.UpdateChangeFlagAndRefresh. A rename rewrites the five increment-ID columns
' in every other table before the Increments row itself, while moving objects to another increment
' rewrites one column on rows picked from the related-objects grid. That grid is rebuilt from
' ListaOggettiCollegatiAQuestoIncremento whenever the current increment, the panel's visibility or
' the references change, and its rows drive navigation into the curve, map and cuboid editors.
Imports ECTDbClassLibrary
Imports LandaVik
Imports GallaNor
Imports DeviceCalibration
Imports DeviceContext
Imports DeviceEditorControlRegistry
Imports DeviceEditorHost

Namespace IxdeLio
''' <summary>
''' Panel for one device's increments. The only field declared here is the rename guard. The device
''' is reached through ActiveDevice.CurrentDevice and sibling panels through ControlRegistry,
''' including this panel's own registered instance through GetIncrements.
''' </summary>
Public Class IncrementsControl

    ''' <summary>
    ''' InitializeComponent has to run first, because every later step touches designer-created
    ''' controls such as RICERCATO_Increment, the navigator and its buttons.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        ' The search box's inner control is wired to CalibrationImporter.AllowInputKeyOnPreview,
        ' while the Enter key itself is acted on in RICERCATO_Increment_KeyDown.
        AddHandler RICERCATO_Increment.Control.PreviewKeyDown, AddressOf CalibrationImporter.AllowInputKeyOnPreview

        RICERCATO_Increment.ToolTipText = CalibrationImporter.LanguageCode
        CalibrationImporter.ApplyTabOrderScheme(Me)
        ' Translated captions for the panel's controls are loaded under the frmDeviceEditor key,
        ' using the shared application menu and the selected language.
        IxneLor.FormAndControlModule.Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)

        IncrementsNavigator.Visible = True

        ' The three navigator button captions use the current descriptor's Name as the form key
        ' together with common button keys, whereas the grid headers later use the fixed key
        ' frmDeviceEditor.
        Increments_Navigator_Aggiungi.Text = VoceDiDatabaseMenu(Generico.SharedVars, EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_ADD", Nothing)
        Increments_Navigator_Elimina.Text = VoceDiDatabaseMenu(Generico.SharedVars, EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_DELETE", Nothing)
        Increments_Navigator_EliminaInutilizzati.Text = VoceDiDatabaseMenu(Generico.SharedVars, EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_DELETE_UNUSED", Nothing)

        CalibrationImporter.SetNavigatorTooltips(IncrementsNavigator)
    End Sub

    ''' <summary>
    ''' Re-entry guard for ValidanuovonomeIncrement. It is True while a rename runs, and during that
    ''' time INCREMENT_ID_TextChanged skips its reload and Increments_Navigator_text stays disabled.
    ''' </summary>
    Private DisableValidaNuovonomeIncrement As Boolean

    ''' <summary>
    ''' Renames the current increment. References are matched by the old ID, and the variable,
    ''' channel and breakpoint increment columns are rewritten, in every table except Increments. After that, the
    ''' Increments row itself is renamed.
    ''' </summary>
    Public Sub ValidanuovonomeIncrement(ByVal nome_Increment As String)

        'Salva cursore di sistema
        Dim StoredCursor As Cursor = Cursor.Current

        ' A rename that is already in progress returns at once, including one triggered again by a
        ' text change the rename itself caused.
        If DisableValidaNuovonomeIncrement Then Return
        DisableValidaNuovonomeIncrement = True
        ' The navigator text box is disabled exactly while the guard is set, and each of the three
        ' exit paths below re-enables it.
        Increments_Navigator_text.Enabled = Not DisableValidaNuovonomeIncrement


        Dim new_nome_Increment As String = nome_Increment
        ' The old ID is read from the list at BindingSource.Position, so it is the increment shown
        ' under the navigator at the moment of the call.
        Dim Increments_pos As Integer = IncrementsNavigator.BindingSource.Position
        Dim old_nome_Increment As String = CType(IncrementsNavigator.BindingSource.List(Increments_pos), DataRowView).Row.Item("ID").ToString

        ' An unchanged name is a no-op: only the guard is released and no row is touched.
        If new_nome_Increment = old_nome_Increment Then
            DisableValidaNuovonomeIncrement = False
            Increments_Navigator_text.Enabled = Not DisableValidaNuovonomeIncrement
            Return
        End If

        ' The availability check runs only when the names differ beyond letter case. Renaming
        ' 'Inc1' to 'INC1' therefore skips the check and goes straight to the rewrite below.
        If (new_nome_Increment.ToUpper = old_nome_Increment.ToUpper) = False Then
            ' non solo case cambiatu
            Dim RowFilter As String
            ' The new name is put between single quotes in a DataTable filter expression. The old
            ' name is passed separately to IsValueAvailable.
            RowFilter = ("ID='" & (new_nome_Increment & "'"))
            ' When IsValueAvailable returns True, message 11 is shown and the method returns with
            ' the guard released and no row changed.
            If CalibrationImporter.IsValueAvailable("Increments", RowFilter, new_nome_Increment, old_nome_Increment) Then
                CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 11, New String() {""})
                DisableValidaNuovonomeIncrement = False
                Increments_Navigator_text.Enabled = Not DisableValidaNuovonomeIncrement
                Return
            End If
        End If

        Dim tmpTable As DataTable
        ' Every table except Increments is scanned. For each of the five increment-ID columns that
        ' a table actually has, every row is compared with the old ID, and matching cells receive
        ' the new ID.
        For Each tmpTable In ActiveDevice.CurrentDevice.DeviceDataSet.Tables

            If tmpTable.TableName <> "Increments" Then
                ' Var_IncrementID and the three breakpoint columns belong to calibration objects
                ' and Channel_IncrementID to channels. A table with none of these columns is
                ' passed over.
                For Each colName As String In New String() {"Var_IncrementID", "Channel_IncrementID", "BreakPoint1_IncrementID", "BreakPoint2_IncrementID", "BreakPoint3_IncrementID"}
                    If tmpTable.Columns.Contains(colName) Then
                        For Each tmpRiga As DataRow In tmpTable.Rows
                            ' StringaNonNull reads the cell as a string, and only cells equal to
                            ' the old ID are edited. Each edit sits inside BeginEdit/EndEdit and
                            ' marks the device as changed.
                            If LandaVik.StringModule.StringaNonNull(tmpRiga, colName) = old_nome_Increment Then
                                tmpRiga.BeginEdit()
                                tmpRiga.Item(colName) = new_nome_Increment
                                tmpRiga.EndEdit()
                                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                            End If
                        Next
                    End If
                Next
            End If
        Next

        Dim IncrementFind_tmp() As DataRow
        ' The Increments row is found by the old ID with Select. If no row matches, the references
        ' above have still been rewritten and only the final refresh runs.
        IncrementFind_tmp = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Increments").Select(("ID='" + (old_nome_Increment + "'")))
        If IncrementFind_tmp.Length > 0 Then

            IncrementFind_tmp(0).BeginEdit()
            ' nome_Increment holds the same value as new_nome_Increment, so the row receives the
            ' name that was validated above.
            IncrementFind_tmp(0).Item("ID") = nome_Increment
            IncrementFind_tmp(0).EndEdit()
            ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

            ' Navigator rows are refreshed here only when an Increments row was actually renamed.
            CalibrationImporter.RefreshCurrentNavigatorRows()
        End If
        CalibrationImporter.UpdateChangeFlagAndRefresh()
        ' The guard is released only after all refreshes. Any INCREMENT_ID text change they raise
        ' therefore returns early instead of reloading the panel in the middle of the rename.
        DisableValidaNuovonomeIncrement = False
        Increments_Navigator_text.Enabled = Not DisableValidaNuovonomeIncrement
    End Sub

    ''' <summary>
    ''' Deletes the current increment only when no object refers to it. Otherwise the factory names
    ''' of the referencing objects are shown in message 13 and nothing is deleted.
    ''' </summary>
    Private Sub Increments_Navigator_Elimina_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Increments_Navigator_Elimina.Click

        Dim Table_Name As String = "Increments"

        ' Without an Increments table there is nothing to delete.
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains(Table_Name) = False Then Exit Sub

        If (IncrementsNavigator.BindingSource.List.Count > 0) Then

            ' Pending changes are accepted before the delete, so the AcceptChanges after Delete
            ' leaves the data set with no pending row states at all.
            ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()

            Dim Incrementrow As DataRow
            ' The row to delete is BindingSource.Current, and its ID is read as a String before
            ' the references are checked.
            Incrementrow = CType(IncrementsNavigator.BindingSource.Current, DataRowView).Row
            Dim key_IDto_delete As String = CType(Incrementrow.Item("ID"), String)

            ' test if Increment not in use
            ' lists Channels, DeviceVariables, CalibrationVariables, CalibrationCurves, CalibrationMaps, CalibrationDevices
            ' if deletable delete
            Dim fileDescription As String = ""

            Dim objectContainerList As New List(Of ECTDevice.Fata)

            ' The device fills objectContainerList with one entry per referencing object. An empty
            ' list is the only condition that allows deletion.
            ActiveDevice.CurrentDevice.ListaOggettiCollegatiAQuestoIncremento(key_IDto_delete, objectContainerList)

            Dim Deletable As Boolean = (objectContainerList.Count = 0)

            If (Not Deletable) Then

                Dim narray(-1) As String

                ' Factory names are joined with single spaces and prefixed by a line break to form
                ' the one argument of message 13. For references 'A' and 'B' the argument becomes
                ' CRLF followed by 'A B'.
                Dim lista(objectContainerList.Count - 1) As String
                For i As Integer = 0 To objectContainerList.Count - 1
                    lista(i) = objectContainerList(i).FactoryName
                Next
                fileDescription = Join(lista, " ")
                narray = {vbCrLf + fileDescription}


                CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 13, narray)

            Else

                ' Delete followed by AcceptChanges removes the row from the table at once, instead
                ' of leaving it in the Deleted state.
                Incrementrow.Delete()

                ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()

                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                CalibrationImporter.UpdateChangeFlagAndRefresh()

                ' Once the row is gone, the navigator, the related-objects grid and the button
                ' states are rebuilt for whichever row became current.
                CalibrationImporter.RefreshCurrentNavigatorRows()
                'filltable per la lista elementi collegati
                AggiornaListaIncrementCollegati()
                ' assegna la proprietà enable e visible ai bottoni di navigazione

                AbilitaControlliIncrementi()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the related-objects grid from scratch on every call. Columns are recreated with
    ''' translated headers, then one row per object referring to the current increment is filled,
    ''' coloured and labelled. The grid is hidden during the fill and autosized only at the end.
    ''' </summary>
    Public Sub AggiornaListaIncrementCollegati()
        ' Rows are cleared before columns so the grid is fully empty before the columns are added
        ' again, which avoids duplicate columns across calls.
        IncrementRelatedObjectsList.Rows.Clear()
        IncrementRelatedObjectsList.Columns.Clear()

        IncrementRelatedObjectsList.Columns.Add("FactoryName", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing))
        ' TableName keeps the raw table name that AttivaOggetto and SpostainIncremento_Click
        ' switch on, while TableTranslatedName shows the user text.
        IncrementRelatedObjectsList.Columns.Add("TableName", "") ': tengo nascosto in quando visUalizzo translated name 
        IncrementRelatedObjectsList.Columns("TableName").Visible = False

        IncrementRelatedObjectsList.Columns.Add("TableTranslatedName", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_CONTAINERNAME", Nothing))

        IncrementRelatedObjectsList.Columns.Add("DimensionIndex", "")
        ' DimensionIndex is a hidden Int16 column. AttivaOggetto reads it back to choose an axis
        ' tab, and SpostainIncremento_Click reads it to choose which increment column to rewrite.
        IncrementRelatedObjectsList.Columns("DimensionIndex").ValueType = Type.GetType("System.Int16")
        IncrementRelatedObjectsList.Columns("DimensionIndex").Visible = False
        IncrementRelatedObjectsList.Columns.Add("DimensionIndexTranslatedName", "")

        IncrementRelatedObjectsList.Columns.Add("Descriptor", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_DESCRIPTORNAME", Nothing))

        IncrementRelatedObjectsList.Columns.Add("Offset", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_X_RELATIVEADDRESS", Nothing))

        ' The grid is hidden with autosizing off while rows are filled. Both settings are restored
        ' after the Try block, even when filling fails.
        IncrementRelatedObjectsList.Visible = False
        IncrementRelatedObjectsList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

        ' When the increments panel is not bound, the grid keeps only its empty columns and is
        ' still shown.
        If ControlRegistry.EditorFlagIncrementsBound Then
            Try
                ' Prende il record corrente della tabella Increments
                If IncrementsNavigator.BindingSource.Current IsNot Nothing Then
                    Dim dataRow As DataRow = CType(IncrementsNavigator.BindingSource.Current, DataRowView).Row
                    Dim IncrementID As String = CType(dataRow.Item("ID"), String)
                    ' An empty current ID lists nothing.
                    If IncrementID <> "" Then

                        Dim ObjKeys As New List(Of ECTDevice.Fata)
                        ActiveDevice.CurrentDevice.ListaOggettiCollegatiAQuestoIncremento(IncrementID, ObjKeys)
                        If ObjKeys.Count > 0 Then

                            ' All rows are added in a single call and then filled by index, so
                            ' rowIndex has to advance exactly once per entry of ObjKeys.
                            IncrementRelatedObjectsList.Rows.Add(ObjKeys.Count)

                            Dim rowIndex As Integer
                            rowIndex = -1

                            ' Rows whose object CalibrationTypeID matches the device's
                            ' NomeDesAttivo, or is empty, are painted white. Every other row is
                            ' painted gray.
                            For Each key As ECTDevice.Fata In ObjKeys
                                rowIndex += 1

                                ' coloro la riga di grigio se la CalibratioNTYpeID dell'oggetto
                                ' selezionato non è compatibile con la CalibratioNTYpeID del device,
                                ' indicando cosí che la riga non è atrrbuibile al device corrente

                                If key.CalibrationTypeID = ActiveDevice.CurrentDevice.NomeDesAttivo Or key.CalibrationTypeID = "" Then
                                    For Each tmpCell As DataGridViewCell In IncrementRelatedObjectsList.Rows(rowIndex).Cells
                                        tmpCell.Style.BackColor = Color.White
                                    Next
                                Else
                                    ' AttivaOggetto tests the current cell's BackColor against
                                    ' Gray, so this colour is what blocks navigation from such
                                    ' rows.
                                    For Each tmpCell As DataGridViewCell In IncrementRelatedObjectsList.Rows(rowIndex).Cells
                                        tmpCell.Style.BackColor = Color.Gray
                                    Next
                                End If

                                ' le operazioni qui sopra servono per dire se posso accedere o no al tab

                                IncrementRelatedObjectsList.Rows(rowIndex).Cells("FactoryName").Value = key.FactoryName
                                IncrementRelatedObjectsList.Rows(rowIndex).Cells("TableName").Value = key.TableName

                                ' The Descriptor column holds the object's CalibrationTypeID,
                                ' which SpostainIncremento_Click later uses as a filter value.
                                IncrementRelatedObjectsList.Rows(rowIndex).Cells("Descriptor").Value = key.CalibrationTypeID

                                ' For Channels the Offset cell receives ChannelIndex, and for the
                                ' calibration tables it receives CalibrationOffset. Any other
                                ' table name leaves both the translated name and Offset empty.
                                Select Case key.TableName

                                    Case "Channels"
                                        IncrementRelatedObjectsList.Rows(rowIndex).Cells("TableTranslatedName").Value = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_CHANNELS", Nothing)
                                        IncrementRelatedObjectsList.Rows(rowIndex).Cells("Offset").Value = key.ChannelIndex
                                    Case "CalibrationValues"
                                        IncrementRelatedObjectsList.Rows(rowIndex).Cells("TableTranslatedName").Value = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_VALUES", Nothing)

                                        IncrementRelatedObjectsList.Rows(rowIndex).Cells("Offset").Value = key.CalibrationOffset

                                    Case "CalibrationCurves"
                                        IncrementRelatedObjectsList.Rows(rowIndex).Cells("TableTranslatedName").Value = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_CURVES", Nothing)
                                        IncrementRelatedObjectsList.Rows(rowIndex).Cells("Offset").Value = key.CalibrationOffset

                                    Case "CalibrationMaps"
                                        IncrementRelatedObjectsList.Rows(rowIndex).Cells("TableTranslatedName").Value = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_MAPS", Nothing)
                                        IncrementRelatedObjectsList.Rows(rowIndex).Cells("Offset").Value = key.CalibrationOffset

                                    Case "CalibrationCuboids"
                                        IncrementRelatedObjectsList.Rows(rowIndex).Cells("TableTranslatedName").Value = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_CUBOIDS", Nothing)
                                        IncrementRelatedObjectsList.Rows(rowIndex).Cells("Offset").Value = key.CalibrationOffset

                                    Case "CalibrationSharedAxes"
                                        IncrementRelatedObjectsList.Rows(rowIndex).Cells("TableTranslatedName").Value = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_SHAREDAXES", Nothing)
                                        IncrementRelatedObjectsList.Rows(rowIndex).Cells("Offset").Value = key.CalibrationOffset

                                    Case Else
                                End Select

                                IncrementRelatedObjectsList.Rows(rowIndex).Cells("DimensionIndex").Value = key.DimensionIndex

                                ' DimensionIndex 0 is labelled as the variable and 1 to 3 as
                                ' breakpoints 1 to 3. Any other value, such as -1, gets an empty
                                ' label.
                                Select Case key.DimensionIndex

                                    Case 0
                                        IncrementRelatedObjectsList.Rows(rowIndex).Cells("DimensionIndexTranslatedName").Value = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_C_VAR", Nothing)

                                    Case 1
                                        IncrementRelatedObjectsList.Rows(rowIndex).Cells("DimensionIndexTranslatedName").Value = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_C_BP1", Nothing)

                                    Case 2
                                        IncrementRelatedObjectsList.Rows(rowIndex).Cells("DimensionIndexTranslatedName").Value = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_C_BP2", Nothing)

                                    Case 3
                                        IncrementRelatedObjectsList.Rows(rowIndex).Cells("DimensionIndexTranslatedName").Value = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_C_BP3", Nothing)

                                    Case Else
                                        IncrementRelatedObjectsList.Rows(rowIndex).Cells("DimensionIndexTranslatedName").Value = ""
                                End Select

                            Next
                        End If

                    End If
                End If
            Catch
                ' An exception while filling is only reported through SuperDebugPrint. Rows
                ' already added stay in the grid, and the grid is still shown below.
                SuperDebugPrint("catch")
            End Try
        End If
        ' Column autosizing is switched on only after every cell has its final text.
        IncrementRelatedObjectsList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        IncrementRelatedObjectsList.Visible = True
        ' Under Mono the added rows keep the template's 17 pixels, too low for their text, and are drawn empty.
        IncrementRelatedObjectsList.AutoResizeRows()
    End Sub

    ''' <summary>
    ''' Reloads the panel for the current increment: it enables both type buttons and the four value
    ''' boxes, then refreshes texts, type and related objects in that order. With an unbound
    ''' navigator or no current row nothing changes, so the controls keep whatever
    ''' AbilitaControlliIncrementi last set.
    ''' </summary>
    Public Sub CaricaDatiIncremento()
        RegolaLayoutIncrementi()

        If ControlRegistry.EditorFlagIncrementsBound Then
            If IncrementsNavigator.BindingSource.Current IsNot Nothing Then

                AlgebraicIncrement.Enabled = True
                PercentageIncrement.Enabled = True
                Increment_ASI.Enabled = True
                Increment_ALI.Enabled = True
                Increment_PSI.Enabled = True
                Increment_PLI.Enabled = True

                AssegnaTestiIncrement()
                AssegnaTipoIncremento()
                AggiornaListaIncrementCollegati()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the type buttons from the current row's Type: 1 checks PercentageIncrement, and any
    ''' other value checks AlgebraicIncrement. The row is read through the registry's Increments
    ''' panel at its Position.
    ''' </summary>
    Public Sub AssegnaTipoIncremento()
        If ControlRegistry.EditorFlagIncrementsBound Then
            If (ControlRegistry.GetIncrements().IncrementsNavigator.BindingSource.List.Count > 0) Then
                Dim tmpRow As DataRow
                tmpRow = CType(ControlRegistry.GetIncrements().IncrementsNavigator.BindingSource.List(ControlRegistry.GetIncrements().IncrementsNavigator.BindingSource.Position), DataRowView).Row

                Select Case System.Convert.ToInt32(tmpRow.Item("Type"))
                    Case 1
                        ' Whenever AlgebraicIncrement's CheckedChanged fires here, its state
                        ' already agrees with Type, so Cambiatipo writes nothing back. For
                        ' example, with Type 1 it becomes unchecked, and with Type 0 it becomes
                        ' checked.
                        AlgebraicIncrement.Checked = False
                        PercentageIncrement.Checked = True
                    Case Else
                        PercentageIncrement.Checked = False
                        AlgebraicIncrement.Checked = True
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the four step values of the current row into their boxes, each formatted by
    ''' NUM_to_STRINGA_decimali_significativi with the arguments 10 and '.'.
    ''' </summary>
    Public Sub AssegnaTestiIncrement()
        If ControlRegistry.EditorFlagIncrementsBound Then
            If IncrementsNavigator.BindingSource.Current IsNot Nothing Then

                ' The filling flag is swapped to True around the four assignments, and the
                ' previous value it returns is handed back afterwards, so the setting that was in
                ' force before the call is restored.
                Dim StoredDontRecursivelyCall As Boolean = CalibrationImporter.ExchangeFillingControlsFlag(True)
                Increment_ASI.Text = NUM_to_STRINGA_decimali_significativi(CType(CType(IncrementsNavigator.BindingSource.Current, DataRowView).Row.Item("AlgebraicSmallIncrement"), Double), 10, ".")
                Increment_ALI.Text = NUM_to_STRINGA_decimali_significativi(CType(CType(IncrementsNavigator.BindingSource.Current, DataRowView).Row.Item("AlgebraicLargeIncrement"), Double), 10, ".")

                Increment_PSI.Text = NUM_to_STRINGA_decimali_significativi(CType(CType(IncrementsNavigator.BindingSource.Current, DataRowView).Row.Item("PercentageSmallIncrement"), Double), 10, ".")
                Increment_PLI.Text = NUM_to_STRINGA_decimali_significativi(CType(CType(IncrementsNavigator.BindingSource.Current, DataRowView).Row.Item("PercentageLargeIncrement"), Double), 10, ".")

                CalibrationImporter.ExchangeFillingControlsFlag(StoredDontRecursivelyCall)
            End If
        End If
    End Sub

    ' Aggiunge un nuovo increment a quelli già disponibili nella tabella Increments del DataSet 

    Private Sub Increments_Navigator_Aggiungi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Increments_Navigator_Aggiungi.Click

        ' Adds a new increment row. Default values are prepared, an ID is proposed by
        ' GetIncrementsID, and the user is asked for the final ID until an accepted one is entered
        ' or the dialog is left.
        Dim Table_Name As String = "Increments"

        ' If the Table does not exists exit
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains(Table_Name) = False Then Exit Sub

        ' Ricalculate a nuovo ID_Incremento
        Dim DefaultAlgericSmallIncrement As Double = 0
        ' The new row's defaults are algebraic steps 0 and 0, percentage steps 0.5 and 5, and Type
        ' 0.
        Dim DefaultAlgericLargeIncrement As Double = 0
        Dim DefaultPercentageSmallIncrement As Double = 0.5
        Dim DefaultPercentageLargeIncrement As Double = 5


        Dim nuovo_ID_Incremento As String
        ' GetIncrementsID receives the device, 1 and the four default values, and returns the ID
        ' that is later offered in the input box.
        nuovo_ID_Incremento = GetIncrementsID(ActiveDevice.CurrentDevice, 1, DefaultAlgericSmallIncrement, DefaultAlgericLargeIncrement, DefaultPercentageSmallIncrement, DefaultPercentageLargeIncrement)

        Dim new_row As DataRow
        ' NewRow only creates a detached row. It joins the table at Rows.Add below, so leaving the
        ' dialog adds nothing.
        new_row = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(Table_Name).NewRow

        new_row("ID") = nuovo_ID_Incremento
        new_row("Type") = 0

        new_row("AlgebraicSmallIncrement") = DefaultAlgericSmallIncrement
        new_row("AlgebraicLargeIncrement") = DefaultAlgericLargeIncrement
        new_row("PercentageSmallIncrement") = DefaultPercentageSmallIncrement
        new_row("PercentageLargeIncrement") = DefaultPercentageLargeIncrement

        nuovo_ID_Incremento = GetIncrementsID(ActiveDevice.CurrentDevice, 1, DefaultAlgericSmallIncrement, DefaultAlgericLargeIncrement, DefaultPercentageSmallIncrement, DefaultPercentageLargeIncrement)

        Dim old_nuovo_ID_Incremento As String
        old_nuovo_ID_Incremento = nuovo_ID_Incremento
        Dim narray() As String
        Dim disable_Dialogue As Boolean

        Do
            narray = New String() {}
            ' The input box (message 12) offers nuovo_ID_Incremento and accepts only letters,
            ' digits, underscore and hyphen, and its answer is uppercased. A True disable_Dialogue
            ' or an empty answer ends the method without adding a row.
            old_nuovo_ID_Incremento = Filtered_Gestione_InputBox(Generico.SharedVars, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, 12, narray, nuovo_ID_Incremento, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_-", disable_Dialogue, False).ToUpper
            If disable_Dialogue Then Exit Sub
            If old_nuovo_ID_Incremento = "" Then Exit Sub

            Dim RowFilter As String = "ID='" & old_nuovo_ID_Incremento & "'"
            ' The entered ID goes to IsValueAvailable for the Increments table. True shows message
            ' 11 and asks again, while False leaves the loop.
            If CalibrationImporter.IsValueAvailable("Increments", RowFilter, old_nuovo_ID_Incremento, "") Then
                CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 11, New String() {""})
            Else
                Exit Do
            End If
        Loop
        ' The ID chosen in the dialog replaces the one assigned to the row earlier.
        new_row("ID") = old_nuovo_ID_Incremento

        ActiveDevice.CurrentDevice.DeviceDataSet.Tables(Table_Name).Rows.Add(new_row)

        ' Position is set to the table's last row index, where Rows.Add appended the new row. This
        ' selects the new row as long as the BindingSource lists rows in table order.
        ControlRegistry.GetIncrements().IncrementsNavigator.BindingSource.Position = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(Table_Name).Rows.Count - 1

        CalibrationImporter.RefreshCurrentNavigatorRows()
        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

        CalibrationImporter.UpdateChangeFlagAndRefresh()

        AbilitaControlliIncrementi()

    End Sub

    ''' <summary>
    ''' Reloads the panel whenever the ID box text changes, except while a rename holds the guard.
    ''' </summary>
    Private Sub INCREMENT_ID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles INCREMENT_ID.TextChanged
        If DisableValidaNuovonomeIncrement Then Return
        CaricaDatiIncremento()
    End Sub

    ''' <summary>
    ''' Only the search button's tooltip is set at load, because the other captions are set in the
    ''' constructor.
    ''' </summary>
    Private Sub IncrementsControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cerca.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT35", Nothing)
    End Sub

    Private Sub RICERCATO_Increment_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RICERCATO_Increment.KeyDown
        ' Enter in the search box hands the typed text and this navigator to
        ' CalibrationImporter.NavigateToMatchingRow.
        If e.KeyCode = Keys.Enter Then CalibrationImporter.NavigateToMatchingRow(RICERCATO_Increment.Text, IncrementsNavigator)
    End Sub

    Private Sub IncrementsControl_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Each time the panel becomes visible, button states are recomputed first and then the
        ' data and related objects are reloaded. Hiding the panel does nothing.
        If Me.Visible Then

            AbilitaControlliIncrementi()
            CaricaDatiIncremento()
            AggiornaListaIncrementCollegati()
        End If
    End Sub

    ''' <summary>
    ''' abilita o disabilita i controlli in base al numero di incrementi presenti
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AbilitaControlliIncrementi()

        ' Delete, delete-unused and rename are enabled only while the registry's Increments
        ' navigator has at least one row.
        Increments_Navigator_Elimina.Enabled = ControlRegistry.GetIncrements().IncrementsNavigator.BindingSource.Count > 0
        Increments_Navigator_EliminaInutilizzati.Enabled = ControlRegistry.GetIncrements().IncrementsNavigator.BindingSource.Count > 0

        BUTTON_CHANGEIncrementNAME.Enabled = ControlRegistry.GetIncrements().IncrementsNavigator.BindingSource.Count > 0

        ' With no rows, the editors are disabled, blanked and reset to algebraic. With rows,
        ' nothing else changes here, and CaricaDatiIncremento is what enables the editors.
        If (ControlRegistry.GetIncrements().IncrementsNavigator.BindingSource.Count = 0) Then

            AlgebraicIncrement.Enabled = False
            PercentageIncrement.Enabled = False

            ' The boxes are disabled before their text is cleared, so Increment_PLI_TextChanged
            ' returns at its Enabled test and writes nothing.
            Increment_ASI.Enabled = False
            Increment_PSI.Enabled = False
            Increment_ALI.Enabled = False
            Increment_PLI.Enabled = False

            ' Checking AlgebraicIncrement raises Cambiatipo, which returns at once because the
            ' navigator count is 0.
            AlgebraicIncrement.Checked = True

            Increment_ASI.Text = ""
            Increment_PSI.Text = ""
            Increment_ALI.Text = ""
            Increment_PLI.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Asks for a new name through input box 22, prefilled with INCREMENT_ID's text and limited to
    ''' the same characters as when adding. The answer is uppercased and passed to
    ''' ValidanuovonomeIncrement unless the dialog was left or returned empty.
    ''' </summary>
    Private Sub BUTTON_CHANGEIncrementNAME_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BUTTON_CHANGEIncrementNAME.Click


        Dim narrayextra(-1) As String

        Dim disable_Dialogue As Boolean

        Dim key_ID As String = Filtered_Gestione_InputBox(Generico.SharedVars, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, 22, narrayextra, INCREMENT_ID.Text, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_-", disable_Dialogue, False).ToUpper
        If disable_Dialogue = True Then Exit Sub


        If key_ID = "" Then Exit Sub

        ValidanuovonomeIncrement(key_ID)

    End Sub

    Private Sub Increments_Navigator_text_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Increments_Navigator_text.TextChanged

        If IncrementsNavigator.BindingSource Is Nothing Then Exit Sub

    End Sub

    ''' <summary>
    ''' Double-click and Enter in the grid both lead to AttivaOggetto.
    ''' </summary>
    Private Sub IncrementRelatedObjectsList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles IncrementRelatedObjectsList.DoubleClick
        AttivaOggetto()
    End Sub

    ''' <summary>
    ''' seleziona nell'editor l'oggetto collegato scelto nella lista
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub AttivaOggetto()
        ' Navigation is refused when the grid has no rows or no current row, or when the current
        ' cell was painted gray because its object's descriptor differs from the device's.
        If IncrementRelatedObjectsList.Rows.Count = 0 Then Exit Sub
        If IncrementRelatedObjectsList.CurrentRow Is Nothing Then Exit Sub
        If IncrementRelatedObjectsList.CurrentCell.Style.BackColor = Color.Gray Then Exit Sub

        Dim DimensionIndex As Integer
        ' DimensionIndex picks the axis tab through BandNameForIndex, and Offset is compared with
        ' each row's OffsetByte in the target navigator.
        DimensionIndex = CType(IncrementRelatedObjectsList.CurrentRow.Cells("DimensionIndex").Value, Integer)

        Dim Offset As Integer
        Offset = CType(IncrementRelatedObjectsList.CurrentRow.Cells("Offset").Value, Integer)

        If IncrementRelatedObjectsList.Rows.Count > 0 Then
            If IncrementRelatedObjectsList.CurrentCell.RowIndex >= 0 Then

                ' Only curves, maps and cuboids are navigated to. Channels, CalibrationValues and
                ' shared-axes rows fall into Case Else and do nothing.
                Select Case CType(IncrementRelatedObjectsList.CurrentRow.Cells("TableName").Value, String)  'TableType

                    Case "CalibrationCurves"
                        ' The main and calibration tabs are switched first, then the curve
                        ' navigator is scanned for the first row whose OffsetByte equals Offset.
                        ' With no match the tabs stay switched and the curve position is
                        ' unchanged.
                        EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageCalibrations")
                        EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationCurves")

                        For CalibrationCurveIndex As Integer = 0 To ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Count - 1
                            Dim dataRow As DataRow
                            dataRow = CType(ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.List(CalibrationCurveIndex), DataRowView).Row
                            If CType(dataRow.Item("OffsetByte"), Integer) = Offset Then
                                ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Position = CalibrationCurveIndex
                                ' The array tab is chosen by the band name BandNameForIndex
                                ' returns for DimensionIndex, so an object listed with index 2
                                ' opens the tab for index 2.
                                ControlRegistry.GetCurvesMain().ArrayTabControl.SelectedTab = ControlRegistry.GetCurvesMain().ArrayTabControl.Tabs(CalibrationImporter.BandNameForIndex(DimensionIndex))
                                Exit For
                            End If
                        Next


                    ' Same search as for curves, run against the maps panel.
                    Case "CalibrationMaps"
                        EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageCalibrations")
                        EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationMaps")

                        For CalibrationMapIndex As Integer = 0 To ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Count - 1
                            Dim dataRow As DataRow

                            dataRow = CType(ControlRegistry.GetMapsMain().MyNavigator.BindingSource.List(CalibrationMapIndex), DataRowView).Row

                            If CType(dataRow.Item("OffsetByte"), Integer) = Offset Then
                                ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Position = CalibrationMapIndex

                                ControlRegistry.GetMapsMain().ArrayTabControl.SelectedTab = ControlRegistry.GetMapsMain().ArrayTabControl.Tabs(CalibrationImporter.BandNameForIndex(DimensionIndex))

                                Exit For
                            End If
                        Next


                    ' Same search again, run against the cuboids panel.
                    Case "CalibrationCuboids"
                        EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageCalibrations")
                        EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationCuboids")

                        For CalibrationCuboidIndex As Integer = 0 To ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Count - 1
                            Dim dataRow As DataRow

                            dataRow = CType(ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.List(CalibrationCuboidIndex), DataRowView).Row


                            If CType(dataRow.Item("OffsetByte"), Integer) = Offset Then

                                ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Position = CalibrationCuboidIndex
                                ControlRegistry.GetCuboidsMain().ArrayTabControl.SelectedTab = ControlRegistry.GetCuboidsMain().ArrayTabControl.Tabs(CalibrationImporter.BandNameForIndex(DimensionIndex))

                                Exit For
                            End If
                        Next

                    Case Else

                End Select
            End If
        End If


    End Sub

    Private Sub IncrementRelatedObjectsList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IncrementRelatedObjectsList.KeyDown
        If e.KeyCode = Keys.Enter Then
            AttivaOggetto()
        End If
    End Sub

    ''' <summary>
    ''' The whole editor is disabled and the wait cursor shown while unused increments are deleted.
    ''' Both are restored afterwards.
    ''' </summary>
    Private Sub Increments_Navigator_EliminaInutilizzati_Click(sender As Object, e As EventArgs) Handles Increments_Navigator_EliminaInutilizzati.Click
        EditorStartup.CurrentDescriptor.Enabled = False
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        EliminaIncrementiInutilizzati()
        Cursor = System.Windows.Forms.Cursors.Default
        EditorStartup.CurrentDescriptor.Enabled = True
    End Sub

    ''' <summary>
    ''' Deletes every increment that has no referencing objects. After each delete the scan restarts
    ''' from index 0, and the outer loop ends after a pass that deletes nothing. With rows A, B and
    ''' C where only B is used, pass 1 deletes A, pass 2 skips B and deletes C, and pass 3 finds
    ''' nothing.
    ''' </summary>
    Private Sub EliminaIncrementiInutilizzati()
        Dim Deleted As Boolean

        ' Pending changes are accepted first, so each AcceptChanges after a Delete commits only
        ' that delete.
        ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()

        Do
            Deleted = False

            Dim item_index As Integer

            ' The For bound is computed once per pass, from the row count at the start of that
            ' pass.
            For item_index = 0 To ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Increments").Rows.Count - 1

                Dim Incrementrowid As String = CType(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Increments").Rows(item_index).Item("ID"), String)

                ' se non è utilizzato da nessun oggetto lo posso cancellare
                Dim objectContainerList As New List(Of ECTDevice.Fata)
                ' Referencing objects are recomputed for each row on every pass, so the work grows
                ' with the number of deletions.
                ActiveDevice.CurrentDevice.ListaOggettiCollegatiAQuestoIncremento(Incrementrowid, objectContainerList)

                If objectContainerList.Count = 0 Then


                    ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Increments").Rows(item_index).Delete()

                    ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()

                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                    ActiveDevice.CurrentDevice.ModificaInizialeContenuto = True
                    ' ModificaInizialeContenuto is set, and each deleted ID is appended on a new
                    ' line of ModificaInizialeContenuto_string as 'Increments Delete ' followed by
                    ' the ID.
                    ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string = ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string & vbCrLf & "Increments Delete " & Incrementrowid

                    Deleted = True


                    ' The For has to be left after a delete: the row is already removed, so the
                    ' later indices have shifted and the loop bound is now one too high.
                    Exit For
                End If
            Next
        Loop Until Not Deleted

        ' The refresh runs once after all deletions. Then button states are recomputed and the
        ' panel is reloaded for the new current row.
        CalibrationImporter.UpdateChangeFlagAndRefresh()

        AbilitaControlliIncrementi()
        CaricaDatiIncremento()
        AggiornaListaIncrementCollegati()
    End Sub

    Public Sub RegolaLayoutIncrementi()
    End Sub

    ''' <summary>
    ''' A right-click with selected cells builds a context menu with one item whose submenu lists
    ''' every other increment ID. Choosing an ID calls SpostainIncremento_Click with that ID as the
    ''' item's text.
    ''' </summary>
    Private Sub IncrementRelatedObjectsList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles IncrementRelatedObjectsList.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then

            If ControlRegistry.EditorFlagIncrementsBound Then
                If IncrementsNavigator IsNot Nothing Then
                    If IncrementsNavigator.BindingSource IsNot Nothing Then
                        If IncrementRelatedObjectsList.SelectedCells.Count > 0 Then
                            ' Items are cleared on each right-click, so the submenu always
                            ' reflects the Increments table at that moment.
                            ContextMenuStrip1.Items.Clear()
                            Dim ddd As New ToolStripMenuItem(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "MENU_MOVEITEMTOIncrement", Nothing))
                            ContextMenuStrip1.Items.Add(ddd)


                            Dim dataRow As DataRow
                            dataRow = CType(IncrementsNavigator.BindingSource.Current, DataRowView).Row
                            Dim IncrementrowID As String = CType(dataRow.Item("ID"), String)


                            For line As Integer = 0 To ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Increments").Rows.Count - 1
                                Dim IncrementLineID As String = CType(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Increments").Rows(line).Item("ID"), String)

                                ' The current increment is left out of the submenu, since moving
                                ' objects to their own increment would change nothing.
                                If IncrementLineID <> IncrementrowID Then
                                    ddd.DropDownItems.Add(IncrementLineID, Nothing, AddressOf SpostainIncremento_Click)
                                End If
                            Next

                            ' The menu opens at the mouse position relative to the grid that
                            ' raised the event.
                            ContextMenuStrip1.Show(CType(sender, Control), e.X, e.Y)
                        End If
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Moves the selected related objects from the current increment to the clicked one. One
    ''' increment-ID column is rewritten on each matching row and that row's derived values are
    ''' recalculated, then the grid is rebuilt.
    ''' </summary>
    Public Sub SpostainIncremento_Click(sender As Object, e As EventArgs)
        Dim clickedItem As String
        ' The target ID is the clicked submenu item's text, as added in
        ' IncrementRelatedObjectsList_MouseDown.
        clickedItem = (CType(sender, ToolStripMenuItem)).Text

        If clickedItem = "" Then Return

        Dim Increments_pos As Integer

        Try
            ' If the navigator position cannot be read, the move is abandoned before any row is
            ' touched.
            Increments_pos = IncrementsNavigator.BindingSource.Position
        Catch
            Return
        End Try

        Dim old_nome_Increment As String = CType(IncrementsNavigator.BindingSource.List(Increments_pos), DataRowView).Row.Item("ID").ToString

        ' The loop runs once per selected cell, so a row with several selected cells is handled
        ' more than once. The later passes find no rows still holding the old ID and change
        ' nothing.
        For Each selectedCell As DataGridViewCell In IncrementRelatedObjectsList.SelectedCells
            Dim line As Integer
            line = selectedCell.RowIndex
            ' check every selected line
            Dim FactoryName As String = IncrementRelatedObjectsList.Rows(line).Cells("FactoryName").Value.ToString
            Dim TableName As String = IncrementRelatedObjectsList.Rows(line).Cells("TableName").Value.ToString
            Dim TableType As String = IncrementRelatedObjectsList.Rows(line).Cells("Descriptor").Value.ToString
            Dim TablePointer As Integer = CType(IncrementRelatedObjectsList.Rows(line).Cells("Offset").Value, Integer)

            ' Tables whose name contains 'Calibration' are handled by DimensionIndex, Channels by
            ' TabAdr, and any other table is ignored.
            If TableName.Contains("Calibration") Then
                Dim DimensionIndex As Integer
                DimensionIndex = CType(IncrementRelatedObjectsList.Rows(line).Cells("DimensionIndex").Value, Integer)
                Dim CalibrationsTable As DataTable = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(TableName)

                ' DimensionIndex -1 or 0 rewrites Var_IncrementID, while 1 to 3 rewrite
                ' BreakPoint1 to BreakPoint3_IncrementID. Other values change nothing, and each
                ' case runs only if the table has its column.
                Select Case DimensionIndex

                    Case -1, 0
                        If CalibrationsTable.Columns.Contains("Var_IncrementID") Then
                            ' Rows are selected by offset, descriptor and old ID, so only the
                            ' chosen object's rows on that axis move. Offset 16, descriptor 'D1'
                            ' and old ID 'INC1' give OffsetByte = 16 AND CalibrationTypeID = 'D1'
                            ' AND Var_IncrementID = 'INC1'.
                            For Each tmpRiga As DataRow In CalibrationsTable.Select("OffsetByte = " + CType(TablePointer, String) + " AND CalibrationTypeID = '" + TableType + "' AND Var_IncrementID = '" + old_nome_Increment + "'")
                                If LandaVik.StringModule.StringaNonNull(tmpRiga, "Var_IncrementID") = old_nome_Increment Then
                                    tmpRiga.BeginEdit()
                                    tmpRiga.Item("Var_IncrementID") = clickedItem
                                    tmpRiga.EndEdit()
                                    ' Each rewritten row goes to the device's representation check
                                    ' and min/max calculation right after EndEdit, before the next
                                    ' row is edited.
                                    ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(tmpRiga)
                                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                End If
                            Next
                        End If

                    Case 1 ' BP1

                        If CalibrationsTable.Columns.Contains("BreakPoint1_IncrementID") Then
                            ' Same filter as for the variable column, but matching the old ID in
                            ' BreakPoint1_IncrementID.
                            For Each tmpRiga As DataRow In CalibrationsTable.Select("OffsetByte = " + CType(TablePointer, String) + " AND CalibrationTypeID = '" + TableType + "' AND BreakPoint1_IncrementID = '" + old_nome_Increment + "'")
                                If LandaVik.StringModule.StringaNonNull(tmpRiga, "BreakPoint1_IncrementID") = old_nome_Increment Then
                                    tmpRiga.BeginEdit()
                                    tmpRiga.Item("BreakPoint1_IncrementID") = clickedItem
                                    tmpRiga.EndEdit()
                                    ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(tmpRiga)
                                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                End If
                            Next
                        End If

                    Case 2 ' BP2

                        If CalibrationsTable.Columns.Contains("BreakPoint2_IncrementID") Then
                            ' Same filter again, on BreakPoint2_IncrementID.
                            For Each tmpRiga As DataRow In CalibrationsTable.Select("OffsetByte = " + CType(TablePointer, String) + " AND CalibrationTypeID = '" + TableType + "' AND BreakPoint2_IncrementID = '" + old_nome_Increment + "'")
                                If LandaVik.StringModule.StringaNonNull(tmpRiga, "BreakPoint2_IncrementID") = old_nome_Increment Then
                                    tmpRiga.BeginEdit()
                                    tmpRiga.Item("BreakPoint2_IncrementID") = clickedItem
                                    tmpRiga.EndEdit()
                                    ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(tmpRiga)
                                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                End If
                            Next
                        End If
                    Case 3 'BP3

                        If CalibrationsTable.Columns.Contains("BreakPoint3_IncrementID") Then
                            ' Same filter again, on BreakPoint3_IncrementID.
                            For Each tmpRiga As DataRow In CalibrationsTable.Select("OffsetByte = " + CType(TablePointer, String) + " AND CalibrationTypeID = '" + TableType + "' AND BreakPoint3_IncrementID = '" + old_nome_Increment + "'")
                                If LandaVik.StringModule.StringaNonNull(tmpRiga, "BreakPoint3_IncrementID") = old_nome_Increment Then
                                    tmpRiga.BeginEdit()
                                    tmpRiga.Item("BreakPoint3_IncrementID") = clickedItem
                                    tmpRiga.EndEdit()
                                    ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(tmpRiga)
                                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                End If
                            Next
                        End If
                End Select
            ElseIf TableName = "Channels" Then
                Dim ChannelsTable As DataTable = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels")

                ' Channel rows are matched by TabAdr equal to the grid's Offset, which was filled
                ' from ChannelIndex, together with the old ID.
                For Each tmpRiga As DataRow In ChannelsTable.Select("TabAdr = " + CType(TablePointer, String) + " AND Channel_IncrementID = '" + old_nome_Increment + "'")
                    If LandaVik.StringModule.StringaNonNull(tmpRiga, "Channel_IncrementID") = old_nome_Increment Then
                        tmpRiga.BeginEdit()
                        tmpRiga.Item("Channel_IncrementID") = clickedItem
                        tmpRiga.EndEdit()
                        ' Each rewritten channel row goes to RicalcolaMinEMaxInRigaCanale, with
                        ' True and False flags and the device data set.
                        ActiveDevice.CurrentDevice.RicalcolaMinEMaxInRigaCanale(True, tmpRiga, ActiveDevice.CurrentDevice.DeviceDataSet, False)
                        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                    End If
                Next
            End If

        Next

        ' The grid is rebuilt so that moved objects drop out of the current increment's list
        ' before the change flag refresh.
        AggiornaListaIncrementCollegati()
        CalibrationImporter.UpdateChangeFlagAndRefresh()

    End Sub


    ''' <summary>
    ''' Enter commits the box's text to the current Increments row; each box's Tag names its column.
    ''' The panel reloads and the change flag is set only when BindTextBoxValue returns True.
    ''' Disabled boxes and the ShowDetails and EditorFlagFillingControls modes are ignored.
    ''' </summary>
    Private Sub Increment_PLI_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Increment_PLI.KeyDown, Increment_ALI.KeyDown, Increment_ASI.KeyDown, Increment_PSI.KeyDown
        If CalibrationImporter.ShowDetails Then
            Exit Sub
        End If
        If ControlRegistry.EditorFlagIncrementsBound = False Then Exit Sub
        If ControlRegistry.EditorFlagFillingControls Then Exit Sub

        If e.KeyCode = Keys.Enter Then
            If Not CType(sender, TextBox).Enabled Then
                Return
            End If

            If Not (IncrementsNavigator.BindingSource.Current Is Nothing) Then
                Dim dataRow As DataRow
                dataRow = CType(IncrementsNavigator.BindingSource.Current, DataRowView).Row
                ' The fifth argument is False here and on LostFocus but True in
                ' Increment_PLI_TextChanged, and this argument is the only difference between the
                ' two commit paths and the per-keystroke call.
                If CalibrationImporter.BindTextBoxValue(dataRow, CType(sender, TextBox), False, "", False, False) Then
                    CaricaDatiIncremento()
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                    CalibrationImporter.UpdateChangeFlagAndRefresh()
                End If
            End If

        End If

    End Sub


    ''' <summary>
    ''' Leaving a box commits its text in the same way as Enter does, after the same early exits.
    ''' </summary>
    Private Sub Increment_PLI_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Increment_PLI.LostFocus, Increment_ALI.LostFocus, Increment_ASI.LostFocus, Increment_PSI.LostFocus
        If CalibrationImporter.ShowDetails Then
            Exit Sub
        End If
        If ControlRegistry.EditorFlagIncrementsBound = False Then Exit Sub
        If ControlRegistry.EditorFlagFillingControls Then Exit Sub

        If Not CType(sender, TextBox).Enabled Then
            Return
        End If

        If IncrementsNavigator.BindingSource.Current IsNot Nothing Then
            Dim dataRow As DataRow
            dataRow = CType(IncrementsNavigator.BindingSource.Current, DataRowView).Row

            If CalibrationImporter.BindTextBoxValue(dataRow, CType(sender, TextBox), False, "", False, False) Then
                CaricaDatiIncremento()
                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                CalibrationImporter.UpdateChangeFlagAndRefresh()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Runs on every text change with the fifth argument True and ignores the result, so no reload
    ''' and no change flag are raised from here.
    ''' </summary>
    Private Sub Increment_PLI_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Increment_PLI.TextChanged, Increment_ALI.TextChanged, Increment_ASI.TextChanged, Increment_PSI.TextChanged
        If CalibrationImporter.ShowDetails Then
            Exit Sub
        End If
        If ControlRegistry.EditorFlagIncrementsBound = False Then Exit Sub
        If ControlRegistry.EditorFlagFillingControls Then Exit Sub

        ' AbilitaControlliIncrementi clears the boxes only after disabling them, so its clearing
        ' stops at this test.
        If Not CType(sender, TextBox).Enabled Then
            Return
        End If

        If IncrementsNavigator.BindingSource.Current IsNot Nothing Then
            Dim dataRow As DataRow
            dataRow = CType(IncrementsNavigator.BindingSource.Current, DataRowView).Row

            CalibrationImporter.BindTextBoxValue(dataRow, CType(sender, TextBox), False, "", True, False)
        End If
    End Sub


    ''' <summary>
    ''' Only AlgebraicIncrement's change is handled, because PercentageIncrement's handler has an
    ''' empty body. The stored type therefore follows AlgebraicIncrement.Checked alone.
    ''' </summary>
    Private Sub AlgebraicIncrement_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AlgebraicIncrement.CheckedChanged
        Cambiatipo()
    End Sub

    ''' <summary>
    ''' Writes Type from the AlgebraicIncrement button: checked gives 0 and unchecked gives 1, and
    ''' the row is written only when this differs from the stored Type. A stored Type 1 with
    ''' Algebraic checked becomes 0, and a stored 0 or 2 with Algebraic unchecked becomes 1.
    ''' </summary>
    Public Sub Cambiatipo()
        If CalibrationImporter.ShowDetails Then Exit Sub
        If ControlRegistry.EditorFlagIncrementsBound = False Then Exit Sub
        If ControlRegistry.EditorFlagFillingControls Then Exit Sub
        ' Returns while details are shown, the panel is unbound or controls are being filled, and
        ' also when the navigator has no BindingSource, no rows or a negative position.
        If ControlRegistry.GetIncrements().IncrementsNavigator.BindingSource Is Nothing Then Exit Sub

        If ControlRegistry.GetIncrements().IncrementsNavigator.BindingSource.Count <= 0 Then Exit Sub
        If ControlRegistry.GetIncrements().IncrementsNavigator.BindingSource.Position < 0 Then Exit Sub


        Dim tmpRow As DataRow
        tmpRow = CType(ControlRegistry.GetIncrements().IncrementsNavigator.BindingSource.List(ControlRegistry.GetIncrements().IncrementsNavigator.BindingSource.Position), DataRowView).Row

        ' Any stored value other than 1 counts as algebraic, which matches the way
        ' AssegnaTipoIncremento reads Type.
        Select Case System.Convert.ToInt32(tmpRow.Item("Type"))

            Case 1
                If (AlgebraicIncrement.Checked) Then
                    tmpRow.Item("Type") = 0
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                    CalibrationImporter.UpdateChangeFlagAndRefresh()
                End If

            Case Else
                If (Not AlgebraicIncrement.Checked) Then
                    tmpRow.Item("Type") = 1
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                    CalibrationImporter.UpdateChangeFlagAndRefresh()
                End If

        End Select

    End Sub

    Private Sub PercentageIncrement_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PercentageIncrement.CheckedChanged

    End Sub


End Class
End Namespace
