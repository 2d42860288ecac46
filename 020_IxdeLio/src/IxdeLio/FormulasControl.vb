' Edits the calibration formulas of the active device: a navigator over the "CalibrationFormulas"
' rows, text boxes for the formula, the inverse formula and the notes, and a grid of the objects
' that reference the current formula. CambiaRecordSecco is the hub. It copies the current row into
' the text boxes while ExchangeFillingControlsFlag is raised, rebuilds the reference grid and then
' sets which controls are enabled. The TextChanged handlers write edits back into the current row,
' set LogicallyDeclaredChangeFlag and call UpdateChangeFlagAndRefresh. Renaming rewrites every
' formula reference in the calibration tables before changing the ID itself, and deleting is
' refused while any reference remains.
Imports ECTDbClassLibrary
Imports GallaNor
Imports LandaVik
Imports IxneLor

Namespace IxdeLio
''' <summary>
''' Besides its designer controls, the only state it keeps is the re-entry flag used by
''' ValidaNuovoNomeFormula. Several steps reach these same widgets through
''' DeviceEditorControlRegistry.ControlRegistry.GetFormulas() instead of Me.
''' </summary>
Public Class FormulasControl

    ''' <summary>
    ''' InitializeComponent must run first, because every following step reads or wires controls it
    ''' creates. The constructor ends with AggiornaStatoControlli so the controls start in their
    ''' no-data state until a binding source is attached.
    ''' </summary>
    Public Sub New()


        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        ' Under Mono the rows keep the template's 17 pixels and their text cells are drawn empty (see ListaVariabiliElfe).
        FormulaRelatedObjectsList.RowTemplate.Height = Math.Max(FormulaRelatedObjectsList.RowTemplate.Height, FormulaRelatedObjectsList.Font.Height + 9)

        ' PreviewKeyDown fires before KeyDown, so the shared handler attached to the search box's
        ' inner control runs ahead of RICERCATO_Formula_KeyDown, which waits for Enter.
        AddHandler RICERCATO_Formula.Control.PreviewKeyDown, AddressOf DeviceCalibration.CalibrationImporter.AllowInputKeyOnPreview
        RICERCATO_Formula.ToolTipText = DeviceCalibration.CalibrationImporter.LanguageCode

        DeviceCalibration.CalibrationImporter.ApplyTabOrderScheme(Me)

        ' Captions are loaded from the "frmDeviceEditor" entries of the application menu in the
        ' selected language, so this control shares its texts with the device editor form.
        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)

        Formula_Help.Text = VoceDiDatabaseMenu(SharedVars, "ToolTip", "CALIBRATIONBASEDSCALING", {})

        Formulas_Navigator.Visible = True
        ' The navigator button captions are looked up under the current descriptor's Name rather
        ' than a fixed form key.
        Formulas_Navigator_Aggiungi.Text = VoceDiDatabaseMenu(SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_ADD")
        Formulas_Navigator_Elimina.Text = VoceDiDatabaseMenu(SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_DELETE")
        Formulas_Navigator_EliminaInutilizzati.Text = VoceDiDatabaseMenu(SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_DELETE_UNUSED")

        DeviceCalibration.CalibrationImporter.SetNavigatorTooltips(Formulas_Navigator)

        ' No binding source exists yet at this point, so this call takes the branch that disables
        ' and empties the editing controls.
        AggiornaStatoControlli()
    End Sub

    ''' <summary>
    ''' Opens an input box prefilled with the current FORMULA_ID, limited to ASCII letters, digits,
    ''' underscore and hyphen, and uppercases the result before handing it to
    ''' ValidaNuovoNomeFormula.
    ''' </summary>
    Private Sub BUTTON_CHANGEFormulaNAME_Click(sender As Object, e As EventArgs) Handles BUTTON_CHANGEFormulaNAME.Click

        Dim DialogIsActive As Boolean
        Dim answer As String = Filtered_Gestione_InputBox(
                                                         SharedVars,
                                                         SharedVars.ApplicationMenu,
                                                         SharedVars.CommonMenu,
                                                         SharedVars.Extern_LinguaSel,
                                                         DEVICEEDITOR_INPUTBOX_ID.Dev_FormulaID,
                                                         {},
                                                         FORMULA_ID.Text,
                                                         "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_-",
                                                         DialogIsActive,
                                                         False).ToUpper

        ' When DialogIsActive is True after the call, the method stops without renaming anything.
        If DialogIsActive Then Exit Sub

        '*** controllo la validità dell'ID nuovo
        If answer = "" Then Exit Sub

        ' An empty answer never reaches this call. Any other answer, even one equal to the current
        ' ID, is passed on, and the comparison happens inside.
        ValidaNuovoNomeFormula(answer)

    End Sub
    Private Sub Formulas_Navigator_text_TextChanged(sender As Object, e As EventArgs) Handles Formulas_Navigator_text.TextChanged

        If Formulas_Navigator.BindingSource Is Nothing Then Exit Sub

    End Sub

    ''' <summary>
    ''' Re-entry guard shared by every exit path of ValidaNuovoNomeFormula. While it is True a
    ''' nested call returns at once, and the navigator text box stays disabled, because its Enabled
    ''' value is always written as Not this flag.
    ''' </summary>
    Dim thisMethodAlreadyActive As Boolean
    ''' <summary>
    ''' Renames the current formula in four steps. It compares old and new IDs, checks for a clash,
    ''' rewrites every referencing cell in the other calibration tables, then changes the ID of the
    ''' formula row itself. Each early exit clears the guard and re-enables the navigator text box
    ''' before leaving.
    ''' </summary>
    Public Sub ValidaNuovoNomeFormula(nome_Formula As String)

        Dim ImmaginiMaType As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current

        If thisMethodAlreadyActive Then Exit Sub
        thisMethodAlreadyActive = True
        Formulas_Navigator_text.Enabled = Not thisMethodAlreadyActive

        Dim Var_FormulaID_Nuovo As String = nome_Formula
        Dim NumeroPosizione As Integer = Formulas_Navigator.BindingSource.Position
        ' The old ID is read from the row at the binding source's Position, not from the
        ' FORMULA_ID text box.
        Dim Var_FormulaID_Vecchio As String = CType(Formulas_Navigator.BindingSource.List(NumeroPosizione), DataRowView).Row("ID").ToString

        ' Identical IDs mean there is nothing to rename, so the method stops here without touching
        ' any table.
        If Var_FormulaID_Nuovo = Var_FormulaID_Vecchio Then

            thisMethodAlreadyActive = False
            Formulas_Navigator_text.Enabled = Not thisMethodAlreadyActive
            Exit Sub
        End If

        ' The clash check is skipped when only the casing differs. For old "k_1" and new "K_1"
        ' both uppercase to "K_1", so the rename goes ahead without querying IsValueAvailable.
        If Var_FormulaID_Nuovo.ToUpper <> Var_FormulaID_Vecchio.ToUpper Then
            ' A True result is treated as the new ID being already taken. The user gets the
            ' AlreadyUsedMeasurementArea message and nothing is changed.
            If DeviceCalibration.CalibrationImporter.IsValueAvailable("CalibrationFormulas", "ID='" & Var_FormulaID_Nuovo & "'", Var_FormulaID_Nuovo, Var_FormulaID_Vecchio) Then
                Dim t() As String = {""}
                CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, DEVICEEDITOR_MSGBOX.AlreadyUsedMeasurementArea, t)

                thisMethodAlreadyActive = False
                Formulas_Navigator_text.Enabled = Not thisMethodAlreadyActive
                Exit Sub
            End If
        End If

        Dim tabella As DataTable
        ' Every table of the device dataset is scanned, and each matching cell in it is rewritten
        ' from the old ID to the new one.
        For Each tabella In DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables
            ' Only tables whose names contain "Calibration" qualify, apart from the formulas table
            ' itself. For example, "CalibrationMaps" is scanned here and "Channels" is not.
            If tabella.TableName <> "CalibrationFormulas" Then
                If tabella.TableName.Contains("Calibration") Then

                    ' Four columns can hold a formula ID: Var_FormulaID and BreakPoint1_FormulaID
                    ' to BreakPoint3_FormulaID. Each is handled by the same loop when the table
                    ' has that column.
                    If tabella.Columns.Contains("Var_FormulaID") Then
                        Dim myRow As DataRow
                        For Each myRow In tabella.Rows
                            If StringaNonNull(myRow, "Var_FormulaID") = Var_FormulaID_Vecchio Then
                                myRow.BeginEdit() ' BeginEdit() indicates the beginning of an edit to the row. 
                                myRow("Var_FormulaID") = Var_FormulaID_Nuovo
                                myRow.EndEdit()
                                ' The change flag is set only when at least one cell actually
                                ' matched the old ID.
                                DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                            End If
                        Next
                    End If


                    ' Same rewrite for the first breakpoint column.
                    If tabella.Columns.Contains("BreakPoint1_FormulaID") Then

                        Dim myRow As DataRow
                        For Each myRow In tabella.Rows
                            If StringaNonNull(myRow, "BreakPoint1_FormulaID") = Var_FormulaID_Vecchio Then
                                myRow.BeginEdit() ' BeginEdit() indicates the beginning of an edit to the row. 
                                myRow("BreakPoint1_FormulaID") = Var_FormulaID_Nuovo
                                myRow.EndEdit()
                                DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                            End If
                        Next
                    End If


                    ' Same rewrite for the second breakpoint column.
                    If tabella.Columns.Contains("BreakPoint2_FormulaID") Then

                        Dim myRow As DataRow
                        For Each myRow In tabella.Rows
                            If StringaNonNull(myRow, "BreakPoint2_FormulaID") = Var_FormulaID_Vecchio Then
                                myRow.BeginEdit() ' BeginEdit() indicates the beginning of an edit to the row. 
                                myRow("BreakPoint2_FormulaID") = Var_FormulaID_Nuovo
                                myRow.EndEdit()
                                DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                            End If
                        Next
                    End If

                    ' Same rewrite for the third breakpoint column.
                    If tabella.Columns.Contains("BreakPoint3_FormulaID") Then

                        For Each myRow As DataRow In tabella.Rows
                            If StringaNonNull(myRow, "BreakPoint3_FormulaID") = Var_FormulaID_Vecchio Then
                                myRow.BeginEdit() ' BeginEdit() indicates the beginning of an edit to the row. 
                                myRow("BreakPoint3_FormulaID") = Var_FormulaID_Nuovo
                                myRow.EndEdit()
                                DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                            End If
                        Next
                    End If
                End If
            End If
        Next

        ' The formula row is found by its old ID only after the references are updated. Only the
        ' first match, DR(0), is renamed, and if none matches only the references will have
        ' changed.
        Dim DR() As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationFormulas").Select("ID='" & Var_FormulaID_Vecchio & "'")

        If DR.Length > 0 Then
            DR(0).BeginEdit() ' BeginEdit() indicates the beginning of an edit to the row. 
            ' nome_Formula holds the same value as Var_FormulaID_Nuovo, so the row and its
            ' references end up with the same ID.
            DR(0).Item("ID") = nome_Formula
            DR(0).EndEdit()

            DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
        End If

        ' A single refresh covers all the edits above. The guard is cleared only after it returns.
        DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
        thisMethodAlreadyActive = False
        Formulas_Navigator_text.Enabled = Not thisMethodAlreadyActive

    End Sub


    ''' <summary>
    ''' Deletes the current formula only when nothing references it. Otherwise it shows the
    ''' referencing objects and leaves the row untouched.
    ''' </summary>
    Private Sub Formulas_Navigator_Elimina_Click(sender As Object, e As EventArgs) Handles Formulas_Navigator_Elimina.Click
        Dim thisTableName As String = "CalibrationFormulas"
        ' Without a "CalibrationFormulas" table in the dataset the click does nothing.
        If Not DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains(thisTableName) Then Exit Sub

        'leggo il record corrente
        If Formulas_Navigator.BindingSource.List.Count > 0 Then

            Dim RecordCorrente As System.Data.DataRow = CType(Formulas_Navigator.BindingSource.Current, System.Data.DataRowView).Row
            Dim TheFormulaID As String = CStr(RecordCorrente.Item("ID"))

            Dim ListaCanali As New List(Of ECTDevice.Fata)
            ' References are collected from the whole dataset here, by a separate helper from the
            ' device method that the reference grid uses.
            ListaOggettiCollegatiAQuestaScalatura(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, TheFormulaID, ListaCanali)
            ' A non-zero Count converts to True, so any single reference blocks the deletion.
            If ListaCanali.Count Then
                Dim Elementi(ListaCanali.Count - 1) As String
                For i As Integer = 0 To ListaCanali.Count - 1
                    Elementi(i) = ListaCanali.Item(i).FactoryName
                Next
                ' The referencing FactoryName values are joined with spaces and sent, after a
                ' leading newline, as the message argument. Two references "A" and "B" give
                ' NewLine & "A B".
                Dim Lista_Elementi As String = Join(Elementi, " ")
                Dim answer() As String = {ControlChars.NewLine & Lista_Elementi}
                CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, DEVICEEDITOR_MSGBOX.AlreadyLinkedFormulaError, answer)
                Exit Sub
            End If
            ' Delete only marks the row as Deleted until AcceptChanges runs. It drops out of the
            ' bound view, so the navigator moves to another record.
            RecordCorrente.Delete()

            DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

            DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()

            ' Reloads the text boxes and the reference grid for whichever record is current after
            ' the deletion.
            CambiaRecordSecco()
        End If

    End Sub

    ''' <summary>
    ''' Sets three control states. With no binding source, every editing control is disabled and
    ''' cleared. With a binding source but no rows, the same happens and FORMULA_ID is emptied too.
    ''' With rows, the editing controls and buttons are enabled. INVERSEFORMULA_CONTENT and
    ''' AddvariableI are left as they are in every branch.
    ''' </summary>
    Private Sub AggiornaStatoControlli()

        If Formulas_Navigator.BindingSource IsNot Nothing Then

            ' The row count is read from the navigator returned by the registry, even though the
            ' Nothing test above used this control's own navigator.
            If DeviceEditorControlRegistry.ControlRegistry.GetFormulas().Formulas_Navigator.BindingSource.Count > 0 Then
                Formulas_Navigator_Elimina.Enabled = True
                Formulas_Navigator_EliminaInutilizzati.Enabled = True
                BUTTON_CHANGEFormulaNAME.Enabled = True
            Else
                Formulas_Navigator_Elimina.Enabled = False
                Formulas_Navigator_EliminaInutilizzati.Enabled = False
                BUTTON_CHANGEFormulaNAME.Enabled = False
            End If

            If DeviceEditorControlRegistry.ControlRegistry.GetFormulas().Formulas_Navigator.BindingSource.Count = 0 Then

                FORMULA_ID.Text = ""
                FORMULA_CONTENT.Enabled = False
                FORMULA_NOTES.Enabled = False
                Addvariable.Enabled = False
                BUTTON_CHANGEFormulaNAME.Enabled = False
                FORMULA_CONTENT.Text = ""
                FORMULA_NOTES.Text = ""

            Else

                FORMULA_CONTENT.Enabled = True
                FORMULA_NOTES.Enabled = True
                Addvariable.Enabled = True
                BUTTON_CHANGEFormulaNAME.Enabled = True

            End If

        Else

            Formulas_Navigator_Elimina.Enabled = False
            Formulas_Navigator_EliminaInutilizzati.Enabled = False
            FORMULA_CONTENT.Enabled = False
            FORMULA_NOTES.Enabled = False
            Addvariable.Enabled = False
            BUTTON_CHANGEFormulaNAME.Enabled = False
            FORMULA_ID.Text = ""
            FORMULA_CONTENT.Text = ""
            FORMULA_NOTES.Text = ""

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the grid of objects that use the current formula. Columns are cleared and recreated
    ''' on every call. The hidden TableName and DimensionIndex columns, together with Offset, are
    ''' what AttivaOggetto later reads to jump to the object.
    ''' </summary>
    Public Sub AggiornaListaFormulaCollegati()

        FormulaRelatedObjectsList.Rows.Clear()
        FormulaRelatedObjectsList.Columns.Clear()

        FormulaRelatedObjectsList.Columns.Add("FactoryName", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_FACTORYNAME"))

        FormulaRelatedObjectsList.Columns.Add("TableName", "")
        FormulaRelatedObjectsList.Columns("TableName").Visible = False
        FormulaRelatedObjectsList.Columns.Add("TableTranslatedName", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_X_CONTAINERNAME"))

        FormulaRelatedObjectsList.Columns.Add("DimensionIndex", "")
        FormulaRelatedObjectsList.Columns("DimensionIndex").ValueType = GetType(Int16)
        FormulaRelatedObjectsList.Columns("DimensionIndex").Visible = False
        FormulaRelatedObjectsList.Columns.Add("DimensionIndexTranslatedName", "")
        FormulaRelatedObjectsList.Columns.Add("Descriptor", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_X_DESCRIPTORNAME"))
        FormulaRelatedObjectsList.Columns.Add("Offset", VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_X_RELATIVEADDRESS"))

        ' The grid is hidden and auto-sizing is turned off while rows are filled. Both are
        ' restored at the end, so column widths are computed once over all cells.
        FormulaRelatedObjectsList.Visible = False
        FormulaRelatedObjectsList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        ' The grid is filled only when the registry reports the scalings as bound. Otherwise it is
        ' shown with its headers and no rows.
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagScalingsBound Then
            ' Any exception while filling is swallowed after a debug print, and the grid is still
            ' shown below with whatever rows were already written.
            Try
                If Formulas_Navigator.BindingSource IsNot Nothing Then
                    If Formulas_Navigator.BindingSource.Current IsNot Nothing Then
                        Dim TheFormulaID As String = CStr(CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row("ID"))
                        If TheFormulaID <> "" Then

                            Dim ListaCanali As New List(Of ECTDevice.Fata)
                            ' References are looked up for the active descriptor, NomeDesAttivo,
                            ' and returned through ListaCanali.
                            DeviceContext.ActiveDevice.CurrentDevice.ListaOggettiCollegatiAQuestaFormula(TheFormulaID, DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo, ListaCanali)
                            If ListaCanali.Count Then
                                ' Rows.Add with a count creates that many empty rows at once, and
                                ' the loop then fills them by position using index.
                                FormulaRelatedObjectsList.Rows.Add(ListaCanali.Count)
                                Dim index As Integer = -1
                                For Each elem As ECTDevice.Fata In ListaCanali
                                    index += 1
                                    ' A row is greyed when its element belongs to another
                                    ' descriptor, while an empty CalibrationTypeID counts as a
                                    ' match. AttivaOggetto ignores grey rows, so those objects
                                    ' cannot be jumped to.
                                    Dim correctContainerElement As Boolean = (elem.CalibrationTypeID = DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo) Or (elem.CalibrationTypeID = "")
                                    For Each c As DataGridViewCell In FormulaRelatedObjectsList.Rows(index).Cells
                                        If Not correctContainerElement Then
                                            c.Style.BackColor = Color.Gray
                                        Else
                                            c.Style.BackColor = Color.White
                                        End If
                                    Next

                                    FormulaRelatedObjectsList.Rows(index).Cells("FactoryName").Value = elem.FactoryName
                                    FormulaRelatedObjectsList.Rows(index).Cells("TableName").Value = elem.TableName
                                    FormulaRelatedObjectsList.Rows(index).Cells("Descriptor").Value = elem.CalibrationTypeID
                                    ' The Offset column comes from ChannelIndex for channels and
                                    ' from CalibrationOffset for every calibration table. A table
                                    ' name not listed leaves both the translated name and the
                                    ' offset empty.
                                    Select Case elem.TableName
                                        Case "Channels"
                                            FormulaRelatedObjectsList.Rows(index).Cells("TableTranslatedName").Value = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_CHANNELS")
                                            FormulaRelatedObjectsList.Rows(index).Cells("Offset").Value = elem.ChannelIndex

                                        Case "CalibrationValues"
                                            FormulaRelatedObjectsList.Rows(index).Cells("TableTranslatedName").Value = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_VALUES")
                                            FormulaRelatedObjectsList.Rows(index).Cells("Offset").Value = elem.CalibrationOffset

                                        Case "CalibrationCurves"
                                            FormulaRelatedObjectsList.Rows(index).Cells("TableTranslatedName").Value = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_CURVES")
                                            FormulaRelatedObjectsList.Rows(index).Cells("Offset").Value = elem.CalibrationOffset

                                        Case "CalibrationMaps"
                                            FormulaRelatedObjectsList.Rows(index).Cells("TableTranslatedName").Value = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_MAPS")
                                            FormulaRelatedObjectsList.Rows(index).Cells("Offset").Value = elem.CalibrationOffset

                                        Case "CalibrationCuboids"
                                            FormulaRelatedObjectsList.Rows(index).Cells("TableTranslatedName").Value = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_CUBOIDS")
                                            FormulaRelatedObjectsList.Rows(index).Cells("Offset").Value = elem.CalibrationOffset

                                        Case "CalibrationSharedAxes"
                                            FormulaRelatedObjectsList.Rows(index).Cells("TableTranslatedName").Value = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_SHAREDAXES")
                                            FormulaRelatedObjectsList.Rows(index).Cells("Offset").Value = elem.CalibrationOffset
                                    End Select

                                    FormulaRelatedObjectsList.Rows(index).Cells("DimensionIndex").Value = elem.DimensionIndex
                                    ' Indexes 0 to 3 pick the labels TAB_C_VAR and TAB_C_BP1 to
                                    ' TAB_C_BP3. Any other index shows an empty dimension name,
                                    ' while the raw number stays in the hidden column.
                                    Select Case elem.DimensionIndex
                                        Case 0
                                            FormulaRelatedObjectsList.Rows(index).Cells("DimensionIndexTranslatedName").Value = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_C_VAR")
                                        Case 1
                                            FormulaRelatedObjectsList.Rows(index).Cells("DimensionIndexTranslatedName").Value = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_C_BP1")
                                        Case 2
                                            FormulaRelatedObjectsList.Rows(index).Cells("DimensionIndexTranslatedName").Value = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_C_BP2")
                                        Case 3
                                            FormulaRelatedObjectsList.Rows(index).Cells("DimensionIndexTranslatedName").Value = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_C_BP3")
                                        Case Else
                                            FormulaRelatedObjectsList.Rows(index).Cells("DimensionIndexTranslatedName").Value = ""
                                    End Select
                                Next
                            End If
                        End If
                    End If
                End If
            Catch
                SuperDebugPrint("catch")
            End Try
        End If
        ' Widths are computed once here, now that every row is filled.
        FormulaRelatedObjectsList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        FormulaRelatedObjectsList.Visible = True

    End Sub


    ''' <summary>
    ''' Adds a formula row. A proposed ID comes from ZenbeDor.GetFormulasID, and the user is asked
    ''' again until the ID is free or the dialog is left. The new row takes the active descriptor as
    ''' CalibrationTypeID, Var_FormulaID_Nuovo as its Formula and an empty InverseFormula.
    ''' </summary>
    Private Sub Formulas_Navigator_Aggiungi_Click(sender As Object, e As EventArgs) Handles Formulas_Navigator_Aggiungi.Click

        Dim thisTableName As String = "CalibrationFormulas"
        If Not DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains(thisTableName) Then Exit Sub

        Dim answer As String
        Dim Var_FormulaID_Nuovo As String = ""
        Dim Var_FormulaIDInverso_Nuovo As String = ""
        ' Whatever Var_FormulaID_Nuovo holds after this call becomes the new row's Formula text.
        ' The returned answer only prefills the first input box.
        answer = ZenbeDor.GetFormulasID(DeviceContext.ActiveDevice.CurrentDevice, Var_FormulaID_Nuovo)
        Dim DialogIsActive As Boolean
        ' Each pass prefills the box with the last answer, so a rejected ID is shown again for
        ' correction.
        Do
            answer = Filtered_Gestione_InputBox(SharedVars,
                                                       SharedVars.ApplicationMenu,
                                                       SharedVars.CommonMenu,
                                                       SharedVars.Extern_LinguaSel,
                                                       DEVICEEDITOR_INPUTBOX_ID.Dev_NewFormulaID,
                                                       {},
                                                       answer,
                                                       "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_-",
                                                       DialogIsActive,
                                                       False).ToUpper

            If DialogIsActive Then Exit Sub

            ' An empty answer cancels, and no row is added.
            If answer = "" Then Exit Sub

            ' A True result means the ID is taken. The message is shown and the loop asks again.
            ' Any other result leaves the loop with answer as the new ID.
            If DeviceCalibration.CalibrationImporter.IsValueAvailable("CalibrationFormulas", "ID='" & answer & "'", answer, "") Then
                Dim t() As String = {""}
                CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, DEVICEEDITOR_MSGBOX.AlreadyUsedMeasurementArea, t)

            Else
                Exit Do
            End If

        Loop

        ' After Rows.Add appends the row, the navigator is positioned at the last table index,
        ' Rows.Count - 1, to select it.
        Dim thisRow As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(thisTableName).NewRow
        thisRow.Item("ID") = answer
        thisRow.Item("CalibrationTypeID") = DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo
        thisRow.Item("Formula") = Var_FormulaID_Nuovo
        thisRow.Item("InverseFormula") = Var_FormulaIDInverso_Nuovo

        'aggiungo il record al dataset
        DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(thisTableName).Rows.Add(thisRow)

        'alla fine mi posiziono nel record appena inserito
        DeviceEditorControlRegistry.ControlRegistry.GetFormulas().Formulas_Navigator.BindingSource.Position = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(thisTableName).Rows.Count - 1

        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

        DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()

        ' Loads the new row into the text boxes, then refreshes the reference grid and control
        ' states.
        CambiaRecordSecco()

    End Sub
    ''' <summary>
    ''' Copies the current row into the formula, inverse formula and notes boxes. It skips
    ''' everything while the descriptor is disabled, as it is during the bulk delete below. The
    ''' previous filling flag is saved and restored rather than forced to False, so nested calls
    ''' keep the outer value.
    ''' </summary>
    Public Sub CambiaRecordSecco()
        If DeviceEditorHost.EditorStartup.CurrentDescriptor.Enabled = False Then Exit Sub
        Dim MeMentre As Boolean = DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(True)
        ' Text boxes are filled only when the formulas are reported as bound and the navigator has
        ' rows. Otherwise the old text stays until AggiornaStatoControlli clears it.
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagFormulasBound Then
            If Formulas_Navigator.BindingSource IsNot Nothing Then
                If Formulas_Navigator.BindingSource.List.Count > 0 Then
                    ' Each box receives the row's own value, so the write-back in its TextChanged
                    ' handler finds no difference for non-null values and leaves the row
                    ' unchanged.
                    DeviceEditorControlRegistry.ControlRegistry.GetFormulas().FORMULA_CONTENT.Text = StringaNonNull(CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row, "Formula")
                    DeviceEditorControlRegistry.ControlRegistry.GetFormulas().INVERSEFORMULA_CONTENT.Text = StringaNonNull(CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row, "InverseFormula")
                    DeviceEditorControlRegistry.ControlRegistry.GetFormulas().FORMULA_NOTES.Text = StringaNonNull(CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row, "Notes")

                End If
            End If
        End If

        DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(MeMentre)

        ' Runs after the flag is restored, on every call including those that filled nothing, so
        ' the grid and the enabled states always follow the current record.
        AggiornaListaFormulaCollegati()
        AggiornaStatoControlli()

    End Sub

    ''' <summary>
    ''' Disabling the descriptor first makes any CambiaRecordSecco call fired while rows are removed
    ''' return at once. One reload is done at the end, after the descriptor is enabled again.
    ''' </summary>
    Private Sub Formulas_Navigator_EliminaInutilizzati_Click(sender As Object, e As EventArgs) Handles Formulas_Navigator_EliminaInutilizzati.Click

        DeviceEditorHost.EditorStartup.CurrentDescriptor.Enabled = False

        Me.Cursor = Cursors.WaitCursor

        EliminaFormulaInutilizzate()

        Me.Cursor = Cursors.Default

        DeviceEditorHost.EditorStartup.CurrentDescriptor.Enabled = True

        DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()

        CambiaRecordSecco()

    End Sub


    ''' <summary>
    ''' Repeats full scans of the formulas table. Each scan deletes the first formula that nothing
    ''' references, then starts over, and the loop ends after a scan that deletes nothing. With rows
    ''' A (unused), B (used) and C (unused), pass 1 deletes A, pass 2 deletes C and pass 3 stops.
    ''' </summary>
    Private Shared Sub EliminaFormulaInutilizzate()
        Dim eliminati As Boolean
        Do
            eliminati = False
            For i As Integer = 0 To DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationFormulas").Rows.Count - 1
                ' Rows already marked Deleted, for example by the delete button, are skipped,
                ' since their fields can no longer be read.
                If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationFormulas").Rows(i).RowState = DataRowState.Deleted Then Continue For
                Dim ScalingID As String = CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationFormulas").Rows(i).Item("ID"))
                Dim ChannelTypeIDNome_sel_comp As String = CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationFormulas").Rows(i).Item("CalibrationTypeID"))

                Dim ListaCanali As New List(Of ECTDevice.Fata)
                ' Each formula is checked against its own CalibrationTypeID, not the active
                ' descriptor, so unused formulas of every descriptor are removed.
                DeviceContext.ActiveDevice.CurrentDevice.ListaOggettiCollegatiAQuestaFormula(ScalingID, ChannelTypeIDNome_sel_comp, ListaCanali)
                If ListaCanali.Count = 0 Then
                    DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationFormulas").Rows(i).Delete()
                    ' AcceptChanges on the whole dataset removes the deleted row physically and
                    ' shifts later indexes. That is why the For loop is left and restarted. It
                    ' also commits every pending change of every table, so no row keeps an Added
                    ' or Modified state afterwards.
                    DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()

                    DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                    DeviceContext.ActiveDevice.CurrentDevice.ModificaInizialeContenuto = True
                    ' Each removed ID is appended to the device's change log text on its own line.
                    DeviceContext.ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string += ControlChars.NewLine & "CalibrationFormulas Delete " & ScalingID

                    eliminati = True
                    Exit For
                End If
            Next
        Loop Until Not eliminati
    End Sub

    Private Sub Formulas_Navigator_text_Click(sender As Object, e As EventArgs) Handles Formulas_Navigator_text.Click
    End Sub

    ''' <summary>
    ''' Any change of the ID box reloads the record, which is how navigating between formulas
    ''' refreshes the other boxes.
    ''' </summary>
    Private Sub FORMULA_ID_TextChanged(sender As Object, e As EventArgs) Handles FORMULA_ID.TextChanged

        CambiaRecordSecco()

    End Sub
    ''' <summary>
    ''' Each time the control becomes visible, the grid columns are auto-sized, the variable lists
    ''' are reloaded and the current record is reloaded, so data changed on other tabs is picked up.
    ''' </summary>
    Private Sub FormulasControl_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Visible Then
            Formula_DATAGRID.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            Dim myDataGridViewColumn As DataGridViewColumn
            For Each myDataGridViewColumn In Formula_DATAGRID.Columns

                myDataGridViewColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            Next
            Formula_DATAGRID.Refresh()

            CaricaVariabiliUlitzzabili()

            CambiaRecordSecco()
        End If
    End Sub

    ''' <summary>
    ''' Fills both variable combo boxes with the FactoryName of CalibrationValues rows that belong
    ''' to the active descriptor, use the device's identity scaling, have no formula and are not
    ''' arrays. For descriptor "D1" the filter starts with "(CalibrationTypeID='D1') AND". The same
    ''' filter feeds both lists.
    ''' </summary>
    Public Sub CaricaVariabiliUlitzzabili()

        Dim SelectionString As String = "(CalibrationTypeID='" & DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo & "') AND (Var_ScalingID='" & DeviceContext.ActiveDevice.CurrentDevice.GetIdentityScaling() & "') AND (Var_FormulaID='') AND (IsArray=False)"

        AvailableVariables.Items.Clear()

        For Each ranghi As DataRow In DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Select(SelectionString)
            AvailableVariables.Items.Add(ranghi.Item("FactoryName"))
        Next


        AvailableVariablesI.Items.Clear()

        For Each ranghi As DataRow In DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Select(SelectionString)
            AvailableVariablesI.Items.Add(ranghi.Item("FactoryName"))
        Next


    End Sub

    ''' <summary>
    ''' Inserts "{name}" at the caret of the formula box. The TextChanged handler then validates and
    ''' saves the new text.
    ''' </summary>
    Private Sub Addvariable_Click(sender As Object, e As EventArgs) Handles Addvariable.Click
        If AvailableVariables.Items.Count > 0 Then
            If AvailableVariables.Text <> "" Then
                FORMULA_CONTENT.Text = FORMULA_CONTENT.Text.Insert(FORMULA_CONTENT.SelectionStart, "{" & AvailableVariables.Text & "}")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Unlike the direct formula, the inverse formula gets "{name}" appended at the end, whatever
    ''' the caret position.
    ''' </summary>
    Private Sub AddvariableI_Click(sender As Object, e As EventArgs) Handles AddvariableI.Click
        If AvailableVariablesI.Items.Count > 0 Then
            If AvailableVariablesI.Text <> "" Then
                INVERSEFORMULA_CONTENT.Text += "{" & AvailableVariablesI.Text & "}"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Validates and saves the formula text. "#B" becomes "1", and each "{name}" becomes that
    ''' variable's Var_MinEdit value, or "?" with an error when it cannot be resolved. The syntax
    ''' check runs only when every name resolved. Errors turn the box red with a tooltip, but the
    ''' raw text is saved either way.
    ''' </summary>
    Private Sub FORMULA_CONTENT_TextChanged(sender As Object, e As EventArgs) Handles FORMULA_CONTENT.TextChanged

        If Formulas_Navigator.BindingSource.Current Is Nothing Then Exit Sub

        Dim TheCurrentFormula As String = FORMULA_CONTENT.Text.Trim
        ' (Replace of Visual Basic gives Nothing for an emptied box, which the check below cannot read)
        TheCurrentFormula = TheCurrentFormula.Replace("#B", "1")
        Dim TheErrorList As New List(Of String)

        Dim startpos As Integer = 0
        Dim stoppos As Integer = 0

        'check if bracketed variables exist in the script
        While InStr(TheCurrentFormula, "{") > 0 And InStr(TheCurrentFormula, "}") > InStr(TheCurrentFormula, "{")
            'leggo il nome della variabile racchiuso tra parentesi
            Dim VarName As String = ""
            ' Each pass takes one bracketed name out of the working copy. The loop runs while a
            ' "{" exists and the first "}" comes after it. For "{K}*#B", with K's Var_MinEdit "5",
            ' the copy becomes "{K}*1" and then "5*1".
            EstrapolaStringaFraDelimitatori(1, TheCurrentFormula, "{", "}", VarName, startpos, stoppos, StringComparison.Ordinal)

            'Verifico se la variabile esiste anagraficamente nel dispositivo
            Dim ListVar() As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Select("(CalibrationTypeID='" & DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo & "') AND (FactoryName = '" & Replace(VarName, "'", "''") & "')")
            ' Only exactly one match resolves. Zero matches and duplicate names both produce the
            ' "Unable to resolve" error.
            If ListVar.Length = 1 Then
                TheCurrentFormula = Replace(TheCurrentFormula, "{" & VarName & "}", StringaNonNull(ListVar(0), "Var_MinEdit"))
            Else
                TheCurrentFormula = Replace(TheCurrentFormula, "{" & VarName & "}", "?")
                TheErrorList.Add("Unable to resolve variable '" & VarName & "'")
            End If

        End While


        ' An unresolved name already fails validation, so the syntax check runs only on a fully
        ' substituted formula.
        If TheErrorList.Count = 0 Then
            Dim TheContainsVariables As Boolean = False
            Dim IsCorrectSyntax As Boolean = False

            If ECTCalibrationMethods.CheckWhetherFormulaIsCorrect(TheCurrentFormula, TheContainsVariables, TheErrorList, IsCorrectSyntax) Then
                FORMULA_CONTENT.BackColor = Color.White
                ToolTip1.SetToolTip(FORMULA_CONTENT, "")

            Else
                FORMULA_CONTENT.BackColor = Color.Red
                ToolTip1.SetToolTip(FORMULA_CONTENT, Join(TheErrorList.ToArray, Environment.NewLine))
            End If
        Else
            FORMULA_CONTENT.BackColor = Color.Red
            ToolTip1.SetToolTip(FORMULA_CONTENT, Join(TheErrorList.ToArray, Environment.NewLine))
        End If


        ' The saved value is the untrimmed text as typed, with its braces, not the substituted
        ' copy. Writing only on a difference stops reloads from marking the device as changed.
        If CStr(CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row("Formula")) <> FORMULA_CONTENT.Text Then
            CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row("Formula") = FORMULA_CONTENT.Text
            DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

            DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()

            AggiornaStatoControlli()

        End If

    End Sub

    ''' <summary>
    ''' The inverse formula is saved without validation, reading the box through the registry. The
    ''' change flag is raised only when the text differs from the row.
    ''' </summary>
    Private Sub INVERSEFORMULA_CONTENT_TextChanged(sender As Object, e As EventArgs) Handles INVERSEFORMULA_CONTENT.TextChanged
        If Formulas_Navigator.BindingSource.Current Is Nothing Then Exit Sub
        If CStr(CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row("InverseFormula")) <> DeviceEditorControlRegistry.ControlRegistry.GetFormulas().INVERSEFORMULA_CONTENT.Text Then
            CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row("InverseFormula") = DeviceEditorControlRegistry.ControlRegistry.GetFormulas().INVERSEFORMULA_CONTENT.Text
            DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

            DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()

            AggiornaStatoControlli()

        End If

    End Sub

    ''' <summary>
    ''' Notes are compared through StringaNonNull, so a null field and an empty box count as equal
    ''' and nothing is written.
    ''' </summary>
    Private Sub FORMULA_NOTES_TextChanged(sender As Object, e As EventArgs) Handles FORMULA_NOTES.TextChanged

        If Formulas_Navigator.BindingSource.Current Is Nothing Then Exit Sub

        If StringaNonNull(CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row, "Notes") <> DeviceEditorControlRegistry.ControlRegistry.GetFormulas().FORMULA_NOTES.Text Then
            CType(Formulas_Navigator.BindingSource.Current, DataRowView).Row("Notes") = DeviceEditorControlRegistry.ControlRegistry.GetFormulas().FORMULA_NOTES.Text
            DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

            DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()

            AggiornaStatoControlli()

        End If

    End Sub


    ' *** ricerca per testo

    Private Sub RICERCATO_Formula_KeyDown(sender As Object, e As KeyEventArgs) Handles RICERCATO_Formula.KeyDown

        ' Only Enter starts the search, which moves the navigator to a row matching the typed
        ' text.
        If e.KeyCode = Keys.Enter Then

            DeviceCalibration.CalibrationImporter.NavigateToMatchingRow(RICERCATO_Formula.Text, Formulas_Navigator)
        End If

    End Sub

    Private Sub AvailableVariables_SelectedIndexChanged(sender As Object, e As EventArgs) Handles AvailableVariables.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Double-click and Enter both jump to the selected related object.
    ''' </summary>
    Private Sub FormulaRelatedObjectsList_DoubleClick(sender As Object, e As EventArgs) Handles FormulaRelatedObjectsList.DoubleClick
        AttivaOggetto()
    End Sub

    ''' <summary>
    ''' Jumps to the object shown in the current grid row. It switches the editor to the right tab
    ''' and moves that tab's navigator to the row whose TabAdr, for channels, or OffsetByte, for
    ''' calibration objects, equals the row's Offset. For curves, maps, cuboids and shared axes it
    ''' also selects the band tab given by DimensionIndex through BandNameForIndex.
    ''' </summary>
    Public Sub AttivaOggetto()
        If FormulaRelatedObjectsList.Rows.Count = 0 Then Exit Sub
        If FormulaRelatedObjectsList.CurrentRow Is Nothing Then Exit Sub

        ' Grey rows belong to another descriptor, and selecting them does nothing. The colour is
        ' set on every cell of the row, so checking the current cell is enough.
        If FormulaRelatedObjectsList.CurrentCell.Style.BackColor = Color.Gray Then Exit Sub
        Dim DimensionIndex As Integer = CInt(FormulaRelatedObjectsList.CurrentRow.Cells("DimensionIndex").Value)
        Dim Offset As Integer = CInt(FormulaRelatedObjectsList.CurrentRow.Cells("Offset").Value)
        If FormulaRelatedObjectsList.Rows.Count > 0 Then
            If FormulaRelatedObjectsList.CurrentCell.RowIndex >= 0 Then
                Select Case CStr(FormulaRelatedObjectsList.CurrentRow.Cells("TableName").Value)
                    Case "Channels"
                        DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageChannels")
                        ' The scan stops at the first row whose address matches. Without a match
                        ' the tab is switched but the position stays where it was.
                        For i As Integer = 0 To DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Count - 1
                            Dim myRow As DataRow = CType(DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List(i), DataRowView).Row
                            If CInt(myRow.Item("TabAdr")) = Offset Then
                                DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Position = i
                                Exit For
                            End If
                        Next
                    Case "CalibrationValues"
                        DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageCalibrations")
                        DeviceEditorHost.EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = DeviceEditorHost.EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationValues")
                        For i As Integer = 0 To DeviceEditorControlRegistry.ControlRegistry.GetValues().Values_Navigator.BindingSource.Count - 1
                            Dim myRow As DataRow = CType(DeviceEditorControlRegistry.ControlRegistry.GetValues().Values_Navigator.BindingSource.List(i), DataRowView).Row
                            If CInt(myRow.Item("OffsetByte")) = Offset Then
                                DeviceEditorControlRegistry.ControlRegistry.GetValues().Values_Navigator.BindingSource.Position = i
                                Exit For
                            End If
                        Next

                    Case "CalibrationCurves"
                        DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageCalibrations")
                        DeviceEditorHost.EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = DeviceEditorHost.EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationCurves")
                        For i As Integer = 0 To DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Count - 1
                            Dim myRow As DataRow = CType(DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.List(i), DataRowView).Row
                            If CInt(myRow.Item("OffsetByte")) = Offset Then
                                DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Position = i
                                DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ArrayTabControl.SelectedTab = DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ArrayTabControl.Tabs(DeviceCalibration.CalibrationImporter.BandNameForIndex(DimensionIndex))
                                Exit For
                            End If
                        Next
                    Case "CalibrationMaps"
                        DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageCalibrations")
                        DeviceEditorHost.EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = DeviceEditorHost.EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationMaps")
                        For i As Integer = 0 To DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Count - 1
                            Dim myRow As DataRow = CType(DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().MyNavigator.BindingSource.List(i), DataRowView).Row
                            If CInt(myRow.Item("OffsetByte")) = Offset Then
                                DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Position = i
                                DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayTabControl.SelectedTab = DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ArrayTabControl.Tabs(DeviceCalibration.CalibrationImporter.BandNameForIndex(DimensionIndex))
                                Exit For
                            End If
                        Next
                    Case "CalibrationCuboids"
                        DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageCalibrations")
                        DeviceEditorHost.EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = DeviceEditorHost.EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationCuboids")
                        For i As Integer = 0 To DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Count - 1
                            Dim myRow As DataRow = CType(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.List(i), DataRowView).Row
                            If CInt(myRow.Item("OffsetByte")) = Offset Then
                                DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Position = i
                                DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayTabControl.SelectedTab = DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ArrayTabControl.Tabs(DeviceCalibration.CalibrationImporter.BandNameForIndex(DimensionIndex))
                                Exit For
                            End If
                        Next
                    Case "CalibrationSharedAxes"
                        DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageCalibrations")
                        ' The shared-axes sub-tab may be missing. The method then stops, with the
                        ' main tab already switched to calibrations.
                        If DeviceEditorHost.EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationSharedAxes") Is Nothing Then Exit Sub
                        DeviceEditorHost.EditorStartup.CurrentDescriptor.TabCalibrationsObjects.SelectedTab = DeviceEditorHost.EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationSharedAxes")
                        For i As Integer = 0 To DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Count - 1
                            Dim myRow As DataRow = CType(DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.List(i), DataRowView).Row
                            If CInt(myRow.Item("OffsetByte")) = Offset Then
                                DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Position = i
                                DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().ArrayTabControl.SelectedTab = DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().ArrayTabControl.Tabs(DeviceCalibration.CalibrationImporter.BandNameForIndex(DimensionIndex))
                                Exit For
                            End If
                        Next
                    ' Other table names do nothing.
                    Case Else

                End Select
            End If
        End If
    End Sub


    ''' <summary>
    ''' Enter on the grid does the same jump as a double-click.
    ''' </summary>
    Private Sub FormulaRelatedObjectsList_KeyDown(sender As Object, e As KeyEventArgs) Handles FormulaRelatedObjectsList.KeyDown
        If e.KeyCode = Keys.Enter Then
            AttivaOggetto()
        End If
    End Sub

End Class
End Namespace
