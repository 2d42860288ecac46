' Edits the calibration limits of the active device descriptor: a navigator walks the limit rows,
' and each move copies the current row's range, format, unit, name, description, type and group
' links into the editing controls. Edits flow back to the same row through the shared importer
' helpers, guarded by ControlRegistry.EditorFlagLimitsBound and, for some handlers,
' ControlRegistry.EditorFlagFillingControls. Grid edits and group-link changes are bracketed by
' PushGridState and ApplyAndPopGridState, with a change-flag refresh in between. Deleting all
' limits unbinds the editor, commits the dataset, optionally reruns ELF validation and
' reinitialises the device editor.
Imports ECTDbClassLibrary
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports IxneLor.FormAndControlModule
Imports GallaNor.CommonModuleAC
Imports LandaVik.StringModule
Imports LandaVik.LorneNex
Imports DeviceCalibration
Imports DeviceEditorControlRegistry
Imports DeviceContext
Imports DeviceEditorHost
Imports ElfSymbolValidation

Namespace IxdeLio
''' <summary>
''' User control whose handlers read and write the DataRowView that Limits_Navigator.BindingSource
''' currently points at.
''' </summary>
Public Class LimitsControl

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ' The search box's hosted control gets the importer's PreviewKeyDown handler, so keys such
        ' as Return can reach RICERCATO_Limit_KeyDown below.
        AddHandler RICERCATO_Limit.Control.PreviewKeyDown, AddressOf CalibrationImporter.AllowInputKeyOnPreview
        RICERCATO_Limit.ToolTipText = CalibrationImporter.LanguageCode

        CalibrationImporter.ApplyTabOrderScheme(Me)

        ' Localised captions are loaded for the whole control and keyed by the current
        ' descriptor's name, before the three buttons get their texts from the menu database.
        Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, Me, EditorStartup.CurrentDescriptor.Name, True)
        Limits_Navigator.Visible = True

        DeleteLimitsButton.Text = VoceDiDatabaseMenu(Generico.SharedVars, EditorStartup.CurrentDescriptor.Name, "BUTTON_LIMITS_DELETE_ALL", Nothing)
        Limits_Pulsante_validazione.Text = VoceDiDatabaseMenu(Generico.SharedVars, EditorStartup.CurrentDescriptor.Name, "BUTTON_LIMITS_VALIDATE", Nothing)
        Limits_pulsante_Esporta.Text = VoceDiDatabaseMenu(Generico.SharedVars, EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_EXPORT", Nothing)

        Call CalibrationImporter.SetNavigatorTooltips(Limits_Navigator)

    End Sub

    Private Sub Limits_Pulsante_validazione_Click(sender As Object, e As EventArgs) Handles Limits_Pulsante_validazione.Click
        CalibrationImporter.ReloadCalibrationLimits()
    End Sub

    ''' <summary>
    ''' Writes the combo's type back to the current row, unless CambiaRecordSecco is only showing
    ''' the row's own type.
    ''' </summary>
    Private Sub LIMITS_TYPES_LIST_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LIMITS_TYPES_LIST.SelectedIndexChanged
        If ControlRegistry.EditorFlagLimitsBound Then
            If LIMITS_TYPES_LIST.Enabled Then
                ' The combo stays disabled for the whole update. While it is disabled,
                ' CambiaRecordSecco skips setting SelectedValue, so a refresh started from here
                ' cannot fire this handler again through that path.
                LIMITS_TYPES_LIST.Enabled = False
                Try
                    Dim r As DataRow
                    ' Reads the row at the binding source's Position. Any exception in this block
                    ' is caught, so the combo is always enabled again at the end.
                    r = (CType(Limits_Navigator.BindingSource.List(Limits_Navigator.BindingSource.Position), DataRowView)).Row

                    'PARAMETRO DECISO DA UN COMBOBOX

                    If CInt(r("Type")) = CInt(LIMITS_TYPES_LIST.SelectedValue) Then
                        ' se non è diverso allora non faccio niente.
                    Else
                        ' The write happens only when the value differs, so selecting the type the
                        ' row already has marks nothing as changed. For example, row Type 2 and
                        ' selected value 2 leaves the row untouched.
                        r.BeginEdit()
                        r("Type") = CInt(LIMITS_TYPES_LIST.SelectedValue)
                        r.EndEdit()
                        CalibrationImporter.UpdateChangeFlagAndRefresh()
                    End If

                Catch ex As Exception
                    SuperDebugPrint("catch")
                End Try
                LIMITS_TYPES_LIST.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The navigator's text changes when the user moves to another record, so each move refreshes
    ''' the displayed fields.
    ''' </summary>
    Private Sub Limits_navigator_text_TextChanged(sender As Object, e As EventArgs) Handles Limits_navigator_text.TextChanged
        If ControlRegistry.EditorFlagLimitsBound Then
            CambiaRecordSecco()
        End If
    End Sub

    ''' <summary>
    ''' Public so other code can refresh the panel. The value returned by
    ''' ExchangeFillingControlsFlag(True) is passed back to it at the end, so a caller that had
    ''' already set the flag finds it unchanged.
    ''' </summary>
    Public Sub CambiaRecordSecco()
        If Not EditorStartup.CurrentDescriptor.Enabled Then Exit Sub

        Dim aa As Boolean = CalibrationImporter.ExchangeFillingControlsFlag(True)

        If ControlRegistry.EditorFlagLimitsBound Then

            ' With an empty list there is no current row, so no control is filled.
            If Limits_Navigator.BindingSource.List.Count > 0 Then

                Call CaricaValoriVisualizzazione()

                'PARAMETRO DECISO DA UN COMBOBOX

                Dim ss As String = ""
                ' The row's type comes back through the ByRef string and is pushed into the combo
                ' only when the combo is enabled. This is how the type handler above blocks this
                ' step.
                Call CalibrationImporter.GetCurrentRecordType(Limits_Navigator, ss)
                If Me.LIMITS_TYPES_LIST.Enabled Then
                    Me.LIMITS_TYPES_LIST.SelectedValue = ss
                End If
                'FINE PARAMETRO DECISO DA UN COMBOBOX

                ControlRegistry.GetLimits().LIMITS_NAME.Text = StringaNonNull(CType(Limits_Navigator.BindingSource.Current, DataRowView).Row, "VarNameL" & CStr(Generico.SharedVars.extern_Selected_Language))

                ControlRegistry.GetLimits().LIMITS_DESCRIPTION.Text = StringaNonNull(CType(Limits_Navigator.BindingSource.Current, DataRowView).Row, "DescL" & CStr(Generico.SharedVars.extern_Selected_Language))

                Call CalibrationImporter.BindGroupColumns(Limits_Navigator, Limits_Groups)

                ' After the group grid is rebound, the remove-link button is usable only if that
                ' grid has a selected row.
                LIMITS_EliminaLinkAGruppo.Enabled = Limits_Groups.SelectedRows.Count > 0

            End If

        End If
        Call CalibrationImporter.ExchangeFillingControlsFlag(aa)

    End Sub

    ''' <summary>
    ''' Removes the link between the current limit and the group whose row holds the first selected
    ''' cell.
    ''' </summary>
    Private Sub LIMITS_EliminaLinkAGruppo_Click(sender As Object, e As EventArgs) Handles LIMITS_EliminaLinkAGruppo.Click

        'Se la griglia contiene valori...
        If Limits_Groups.Rows.Count > 0 Then
            'Se è stato selezionato qualche valore...
            If Limits_Groups.SelectedCells.Count > 0 Then
                CalibrationImporter.PushGridState(LIMITS_ALL)

                ' The group ID goes in the fourth argument with an empty third, the opposite of
                ' the add handler below.
                Call CalibrationImporter.UpdateGroupIdFromGrid(Limits_Navigator, Limits_Groups, "", CStr(Limits_Groups.Rows(Limits_Groups.SelectedCells.Item(0).RowIndex).Cells("ID").Value))

                LIMITS_EliminaLinkAGruppo.Enabled = Limits_Groups.SelectedRows.Count > 0

                Call CalibrationImporter.ApplyAndPopGridState(LIMITS_ALL)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Links the one selected available group to the current limit, unless the limit already has
    ''' it.
    ''' </summary>
    Private Sub LIMITS_AggiungiLinkAGruppo_Click(sender As Object, e As EventArgs) Handles LIMITS_AggiungiLinkAGruppo.Click
        Dim Gruppo As String

        Dim trovato As Boolean
        If Limits_AvailableGroups.Rows.Count > 0 Then
            If Limits_AvailableGroups.SelectedRows.Count = 1 Then
                Gruppo = CStr(Limits_AvailableGroups.SelectedRows(0).Cells("ID").Value)
                ' A linear scan of the linked groups' IDs. If the selected ID is already listed,
                ' for example "7" in both grids, nothing is changed.
                For i As Integer = 0 To Limits_Groups.Rows.Count - 1
                    If CStr(Limits_Groups.Rows(i).Cells("ID").Value) = Gruppo Then
                        trovato = True
                        Exit For
                    End If
                Next
                If Not trovato Then

                    CalibrationImporter.PushGridState(LIMITS_ALL)

                    Call CalibrationImporter.UpdateGroupIdFromGrid(Limits_Navigator, Limits_Groups, Gruppo, "")

                    LIMITS_EliminaLinkAGruppo.Enabled = Limits_Groups.SelectedRows.Count > 0

                    Call CalibrationImporter.ApplyAndPopGridState(LIMITS_ALL)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the range, format and unit controls from the current row. The range check at 159 then
    ''' runs while the filling flag is set.
    ''' </summary>
    Private Sub CaricaValoriVisualizzazione()
        If ControlRegistry.EditorFlagLimitsBound Then
            Dim aa As Boolean = CalibrationImporter.ExchangeFillingControlsFlag(True)
            ' Both limits are formatted with 10 as the second argument and "." as the separator,
            ' matching the comma-to-dot rule in VerificaMinimoMassimoLimite.
            LIMITS_MINEDIT.Text = NUM_to_STRINGA_decimali_significativi(CDbl(CType(Limits_Navigator.BindingSource.Current, DataRowView).Row("MinEdit")), 10, ".")
            LIMITS_MAXEDIT.Text = NUM_to_STRINGA_decimali_significativi(CDbl(CType(Limits_Navigator.BindingSource.Current, DataRowView).Row("MaxEdit")), 10, ".")
            VerificaMinimoMassimoLimite(LIMITS_MINEDIT, LIMITS_MAXEDIT)
            LIMITS_FORMAT.Text = CStr(CType(Limits_Navigator.BindingSource.Current, DataRowView).Row("Format"))
            LIMITS_UNIT.Text = CStr(CType(Limits_Navigator.BindingSource.Current, DataRowView).Row("Unit"))
            Call CalibrationImporter.ExchangeFillingControlsFlag(aa)
        End If
    End Sub

    ''' <summary>
    ''' Every text change is written to the current row at once, but only when the panel is bound
    ''' and a current row exists.
    ''' </summary>
    Private Sub LIMITS_FORMAT_TextChanged(sender As Object, e As EventArgs) Handles LIMITS_FORMAT.TextChanged
        If ControlRegistry.EditorFlagLimitsBound AndAlso Limits_Navigator.BindingSource.Current IsNot Nothing Then
            CalibrationImporter.BindTextBoxValue(CType(Limits_Navigator.BindingSource.Current, DataRowView).Row, LIMITS_FORMAT, False, "", False, False)
        End If
    End Sub

    Private Sub LIMITS_UNIT_TextChanged(sender As Object, e As EventArgs) Handles LIMITS_UNIT.TextChanged
        If ControlRegistry.EditorFlagLimitsBound AndAlso Limits_Navigator.BindingSource.Current IsNot Nothing Then
            CalibrationImporter.BindTextBoxValue(CType(Limits_Navigator.BindingSource.Current, DataRowView).Row, LIMITS_UNIT, False, "", False, False)
        End If
    End Sub

    Private Sub DeleteLimitsButton_Click(sender As Object, e As EventArgs) Handles DeleteLimitsButton.Click
        DeleteLimitsButton_Code()
    End Sub

    ''' <summary>
    ''' Public so the delete-all action can also run outside the button click.
    ''' </summary>
    Public Sub DeleteLimitsButton_Code()

        Dim categoryInForm As SoftwareCategory
        Using d As ECTDescriptor = New ECTDescriptor(Generico.SharedVars, ActiveDevice.CurrentDevice)

            ' The category is the trimmed text of the types panel's category box converted to an
            ' integer and cast to SoftwareCategory. Non-numeric text makes CInt throw.
            categoryInForm = CType(CInt(Trim(ControlRegistry.GetTypes().TYPE_CATEGORY.Text)), SoftwareCategory)
            Call d.EliminaLimitiDescrittore(categoryInForm, ActiveDevice.CurrentDevice.NomeDesAttivo)

            ' Clearing the bound flag makes this control's handlers stop writing into rows while
            ' the editor is rebuilt.
            ControlRegistry.EditorFlagLimitsBound = False
            ' AcceptChanges commits the deletions in the dataset. The logical change flag set next
            ' records that the device was still modified.
            ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()
            ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

            CalibrationImporter.UpdateChangeFlagAndRefresh()

        End Using

        Dim fileDate As DateTime
        ' Only ELF-oriented devices are validated again, with the file name returned by the device
        ' and the date filled through fileDate.
        If ActiveDevice.CurrentDevice.ElfOriented Then
            Dim s As String = ActiveDevice.CurrentDevice.GetCompletoELFESTNameAndData(fileDate)
            Dim esito As Boolean = False
            ElfValidationWorkflow.RunWithControlsDisabled(s, False, "", esito)
        End If

        ' Runs after the descriptor object is disposed and any validation has finished, so the
        ' editor is rebuilt from the committed data.
        Call CalibrationImporter.InitializeDeviceEditor()
    End Sub

#Region "Gestione formattazione controllo in funzione della formattazione generale"


#Region "Intestazione tabella"

    Private Sub LimitsControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        cerca.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT35", Nothing)
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Spaces in a limit name become underscores before saving. For example, "max speed" is stored
    ''' as "max_speed".
    ''' </summary>
    Private Sub LIMITS_NAME_LostFocus(sender As Object, e As EventArgs) Handles LIMITS_NAME.LostFocus
        If ControlRegistry.EditorFlagLimitsBound Then
            LIMITS_NAME.Text = LIMITS_NAME.Text.Replace(" ", "_")
            CalibrationImporter.BindTextBoxValue(CType(Limits_Navigator.BindingSource.Current, DataRowView).Row, LIMITS_NAME, False, "", False, False)
        End If

    End Sub

    Private Sub LIMITS_DESCRIPTION_LostFocus(sender As Object, e As EventArgs) Handles LIMITS_DESCRIPTION.LostFocus
        If ControlRegistry.EditorFlagLimitsBound Then
            CalibrationImporter.BindTextBoxValue(CType(Limits_Navigator.BindingSource.Current, DataRowView).Row, LIMITS_DESCRIPTION, False, "", False, False)
        End If
    End Sub

    Private Sub LIMITS_ALL_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles LIMITS_ALL.CellBeginEdit
        Call CalibrationImporter.ClearDataGridSelection(LIMITS_ALL)
    End Sub

    ''' <summary>
    ''' Every finished cell edit marks the device changed. The push before and the apply-and-pop
    ''' after keep the grid state across the refresh.
    ''' </summary>
    Private Sub LIMITS_ALL_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles LIMITS_ALL.CellEndEdit
        CalibrationImporter.PushGridState(LIMITS_ALL)

        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
        CalibrationImporter.UpdateChangeFlagAndRefresh()

        Call CalibrationImporter.ApplyAndPopGridState(LIMITS_ALL)
    End Sub

    Private Sub LIMITS_ALL_KeyDown(sender As Object, e As KeyEventArgs) Handles LIMITS_ALL.KeyDown
        Call CalibrationImporter.StandardDataGridViewKeyDownNoAppCopyPaste(LIMITS_ALL, e)
    End Sub

    Private Sub RICERCATO_Limit_KeyDown(sender As Object, e As KeyEventArgs) Handles RICERCATO_Limit.KeyDown

        ' Only Return starts a search, using the box's whole text against the navigator's rows.
        If e.KeyCode = Keys.Return Then

            Call CalibrationImporter.NavigateToMatchingRow(RICERCATO_Limit.Text, Limits_Navigator)

        End If
    End Sub

    ''' <summary>
    ''' Skipped while controls are being filled, because CaricaValoriVisualizzazione already runs
    ''' the check after filling.
    ''' </summary>
    Private Sub LIMITS_MINEDIT_LostFocus(sender As Object, e As EventArgs) Handles LIMITS_MINEDIT.LostFocus
        If ControlRegistry.EditorFlagLimitsBound Then
            If Not ControlRegistry.EditorFlagFillingControls Then
                VerificaMinimoMassimoLimite(LIMITS_MINEDIT, LIMITS_MAXEDIT)
            End If
        End If
    End Sub

    Private Sub LIMITS_MAXEDIT_LostFocus(sender As Object, e As EventArgs) Handles LIMITS_MAXEDIT.LostFocus
        If ControlRegistry.EditorFlagLimitsBound Then

            If Not ControlRegistry.EditorFlagFillingControls Then
                VerificaMinimoMassimoLimite(LIMITS_MINEDIT, LIMITS_MAXEDIT)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both boxes get commas changed to dots first, because Val reads only "." as the decimal point
    ''' and stops at the first character it cannot parse. Val("3,5") would give 3, while Val("3.5")
    ''' gives 3.5.
    ''' </summary>
    Public Sub VerificaMinimoMassimoLimite(minedit As TextBox, maxedit As TextBox)

        minedit.Text = minedit.Text.Replace(",", ".")
        Dim minLimit As Double = Val(minedit.Text)

        maxedit.Text = maxedit.Text.Replace(",", ".")
        Dim maxLimit As Double = Val(maxedit.Text)


        ' A minimum above the maximum is clamped to it. For example, min "10" and max "2" leave
        ' both boxes showing "2". Equal values are kept.
        If minLimit > maxLimit Then
            minedit.Text = maxedit.Text
        End If
        ' Both boxes are written back to the current row even when nothing was clamped, so the
        ' dot-normalised text is always saved.
        CalibrationImporter.BindTextBoxValue(CType(Limits_Navigator.BindingSource.Current, DataRowView).Row, LIMITS_MINEDIT, False, "", False, False)
        CalibrationImporter.BindTextBoxValue(CType(Limits_Navigator.BindingSource.Current, DataRowView).Row, LIMITS_MAXEDIT, False, "", False, False)
    End Sub

    Private Sub Limits_Groups_SelectionChanged(sender As Object, e As EventArgs) Handles Limits_Groups.SelectionChanged
        LIMITS_EliminaLinkAGruppo.Enabled = Limits_Groups.SelectedRows.Count > 0
    End Sub
    Private Sub Limits_AvailableGroups_SelectionChanged(sender As Object, e As EventArgs) Handles Limits_AvailableGroups.SelectionChanged
        LIMITS_AggiungiLinkAGruppo.Enabled = Limits_AvailableGroups.SelectedRows.Count > 0

    End Sub

    ''' <summary>
    ''' An empty description is shown in red only while the panel is bound. Otherwise the background
    ''' goes back to white.
    ''' </summary>
    Private Sub LIMITS_DESCRIPTION_TextChanged(sender As Object, e As EventArgs) Handles LIMITS_DESCRIPTION.TextChanged
        If ControlRegistry.EditorFlagLimitsBound Then
            If LIMITS_DESCRIPTION.Text = "" Then
                LIMITS_DESCRIPTION.BackColor = Color.Red
            Else
                LIMITS_DESCRIPTION.BackColor = Color.White
            End If
        Else
            LIMITS_DESCRIPTION.BackColor = Color.White
        End If
    End Sub

    Private Sub LimitsControl_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then
            ' Clears a filling flag that was left set, so edits made on this page are saved.
            If ControlRegistry.EditorFlagFillingControls Then CalibrationImporter.ExchangeFillingControlsFlag(False)

            ' Column widths are applied once after a device is opened. Clearing IsDeviceOpen stops
            ' later visibility changes from applying them again.
            If CalibrationImporter.IsDeviceOpen Then
                Call CalibrationImporter.ApplyDataGridColumnWidths("Limits", ControlRegistry.GetLimits().LIMITS_ALL)
                CalibrationImporter.IsDeviceOpen = False
            End If

            ControlRegistry.GetLimits().Limits_Pulsante_validazione.Visible = ActiveDevice.CurrentDevice.ElfOriented _
                And (ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationLimits").Select("CalibrationTypeID='" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'").Length > 0)

            ControlRegistry.GetLimits().Limits_Pulsante_validazione.Visible = CalibrationImporter.HasMatchingCalibrationType()

            Call CalibrationImporter.SetGroupColumnHeaders(Limits_AvailableGroups)

            Call CalibrationImporter.ConfigureColumns(LIMITS_ALL, Me)
            ' Hidden after ConfigureColumns has run, so this is the last setting the Open column
            ' gets.
            LIMITS_ALL.Columns("Open").Visible = False

        End If
    End Sub
    Private Sub LIMITS_ALL_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles LIMITS_ALL.CellPainting
        CalibrationImporter.HighlightUnvalidatedCell(CType(sender, DataGridView), e.RowIndex)
    End Sub

    ''' <summary>
    ''' The checkbox value is saved only when the panel is bound, controls are not being filled and
    ''' the checkbox is enabled. Programmatic changes during filling therefore do not reach the row.
    ''' </summary>
    Private Sub OpenVariable_CheckedChanged(sender As Object, e As EventArgs) Handles OpenVariable.CheckedChanged
        If ControlRegistry.EditorFlagLimitsBound Then
            If Not ControlRegistry.EditorFlagFillingControls Then
                If CType(sender, CheckBox).Enabled Then
                    Call CalibrationImporter.SaveCheckBoxValue(CType(Limits_Navigator.BindingSource.Current, DataRowView).Row, CType(sender, CheckBox), "", False, False)
                End If
            End If
        End If
    End Sub
    Private Sub Limits_pulsante_Esporta_Click(sender As Object, e As EventArgs) Handles Limits_pulsante_Esporta.Click
        ' Passes the "CalibrationLimits" table name with the grid and navigator to the shared
        ' descriptor routine.
        Call CalibrationImporter.ImportTargetDescriptors("CalibrationLimits", LIMITS_ALL, Limits_Navigator)
    End Sub
End Class
End Namespace
