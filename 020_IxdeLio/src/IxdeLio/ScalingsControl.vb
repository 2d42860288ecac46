' Drives the editing panel for calibration scalings of the current device. A navigator bound to
' the CalibrationScalings table selects the current row, and the handlers here keep that row, its
' mirrored text boxes and the enabled state of the formula and limits groups consistent. Every
' change to device data raises the device's LogicallyDeclaredChangeFlag and then asks
' CalibrationImporter to refresh. Renaming a scaling first rewrites references to the old ID in
' calibration tables, Channels and VirtualChannels, and renames the scaling row itself last.
' Deletion is refused while any linked object is found, and their names are shown to the user.
Imports System.Data.SqlClient
Imports ECTDbClassLibrary.CymeTix
Imports LandaVik
Imports LandaVik.ConversionFunctions
Imports ECTDbClassLibrary.ECTDevice.FunctionsModule
Imports ECTDbClassLibrary.ZenbeDor
Imports ECTDbClassLibrary.ECTDevice
Imports GallaNor
Imports ECTASAP2If.ECTASAP2
Imports ECTDbClassLibrary
Imports System.Data.Common
Imports ECTASAP2If.ECTASAP2.Standards.RecordsDescriptions
Imports ECTASAP2If.ECTASAP2.Standards
Imports ZalteTra.FunctionsModule.ControlsEnableModule
Imports DeviceCalibration
Imports DeviceContext
Imports DeviceEditorControlRegistry
Imports DeviceEditorHost

Namespace IxdeLio
Partial Public Class ScalingsControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Designer-created controls are declared WithEvents so that Handles clauses can attach to
    ''' them.
    ''' </summary>
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents ScalingFormulaPreviewLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents ScalingRelatedObjectsList As System.Windows.Forms.DataGridView
    Friend WithEvents Scalings_Navigator_EliminaInutilizzati As System.Windows.Forms.ToolStripButton
    Friend WithEvents Button_Edit_Scaling As System.Windows.Forms.Button
    Friend WithEvents Scaling_enumerators_data_group As GroupBox
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip

    Public Sub New()
        InitializeComponent()
        ' Under Mono the rows keep the template's 17 pixels and their text cells are drawn empty (see ListaVariabiliElfe).
        ScalingRelatedObjectsList.RowTemplate.Height = Math.Max(ScalingRelatedObjectsList.RowTemplate.Height, ScalingRelatedObjectsList.Font.Height + 9)
        ' PreviewKeyDown is the point where a key can be marked as an input key before the tool
        ' strip handles it, so the search box's keys pass through CalibrationImporter first.
        AddHandler RICERCATO_Scaling.Control.PreviewKeyDown, AddressOf CalibrationImporter.AllowInputKeyOnPreview
        RICERCATO_Scaling.ToolTipText = CalibrationImporter.LanguageCode
        CalibrationImporter.ApplyTabOrderScheme(Me)
        ' Loads localized captions for this control from the frmDeviceEditor entries, so the panel
        ' shares the device editor's translations.
        IxneLor.FormAndControlModule.Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)
        ScalingsNavigator.Visible = True
        ' These run after the language load, so the three navigator captions end up with the
        ' database menu text looked up by key for the current descriptor.
        Scalings_Navigator_Aggiungi.Text = VoceDiDatabaseMenu(Generico.SharedVars, EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_ADD", Nothing)
        Scalings_Navigator_Elimina.Text = VoceDiDatabaseMenu(Generico.SharedVars, EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_DELETE", Nothing)
        Scalings_Navigator_EliminaInutilizzati.Text = VoceDiDatabaseMenu(Generico.SharedVars, EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_DELETE_UNUSED", Nothing)
        CalibrationImporter.SetNavigatorTooltips(ScalingsNavigator)
    End Sub

    ''' <summary>
    ''' Mirrors the numeric code of the chosen limit type into SCALING_LIMIT_CODE. Str puts a
    ''' leading space before non-negative numbers, so 3 becomes " 3" and Trim yields "3".
    ''' </summary>
    Private Sub UpdateLimitCodeText(eventSender As Object, e As EventArgs) Handles LimitTypeList.SelectedIndexChanged
        Dim Lim_TypeVal As Integer
        CalibrationImporter.GetComboItemNumber(LimitTypeList, Lim_TypeVal)
        SCALING_LIMIT_CODE.Text = Trim(Str(Lim_TypeVal))
    End Sub

    ''' <summary>
    ''' Same pattern as UpdateLimitCodeText, writing the limit mode code.
    ''' </summary>
    Private Sub UpdateLimitModeText(eventSender As Object, e As EventArgs) Handles LimitModeList.SelectedIndexChanged
        Dim Lim_ModeVal As Integer
        CalibrationImporter.GetComboItemNumber(LimitModeList, Lim_ModeVal)
        SCALING_LIMIT_MODE.Text = Trim(Str(Lim_ModeVal))
    End Sub

    ''' <summary>
    ''' Same pattern again, writing the breakpoint range code.
    ''' </summary>
    Private Sub UpdateBpRangeText(eventSender As Object, e As EventArgs) Handles BPRANGEList.SelectedIndexChanged
        Dim Scal_RangeVal As Integer
        CalibrationImporter.GetComboItemNumber(BPRANGEList, Scal_RangeVal)
        SCALING_LIMIT_BPRANGE.Text = Trim(Str(Scal_RangeVal))
    End Sub

    ''' <summary>
    ''' Toggling the radio pair fires this handler and OnType1CheckedChanged once each. Because the
    ''' Type is compared before it is written, only the first of the two changes the row's Type and
    ''' raises the change flag. Nothing happens until the editor reports the scalings as bound, so
    ''' check changes made before binding leave the data alone.
    ''' </summary>
    Private Sub OnType2CheckedChanged(eventSender As Object, e As EventArgs) Handles SCALINGTYPE_2.CheckedChanged
        If ControlRegistry.EditorFlagScalingsBound Then
            Dim row As DataRow
            ' The row behind the navigator's current position is edited directly, so the new Type
            ' is seen by everything bound to the same table.
            row = CType(Me.ScalingsNavigator.BindingSource.Current, DataRowView).Row
            If SCALINGTYPE_2.Checked Then
                If CInt(row("Type")) <> 2 Then
                    row("Type") = 2
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                End If
                ' Type 2 is the limits form, so the formula inputs are disabled and the limit
                ' inputs are enabled. Type 1 below is the reverse.
                Me.SCALING_TYPE.Text = "2"
                Me.Scaling_formula_data_group.Enabled = False
                Me.Scaling_limits_data_group.Enabled = True
            Else
                If CInt(row("Type")) <> 1 Then
                    row("Type") = 1
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                End If
                Me.SCALING_TYPE.Text = "1"
                Me.Scaling_limits_data_group.Enabled = False
                Me.Scaling_formula_data_group.Enabled = True
            End If

            ' SCALING_TYPE.Text was set just above to "1" or "2", so CInt cannot fail here. The
            ' gain/offset label pairs are then re-checked against the new type.
            CalibrationImporter.MarkInvalidLabelPairs(Me.SCALING_G1, Me.SCALING_O1, Me.SCALING_G2, Me.SCALING_O2, CInt(SCALING_TYPE.Text))
            CalibrationImporter.UpdateChangeFlagAndRefresh()
        End If
    End Sub

    ''' <summary>
    ''' Mirror of OnType2CheckedChanged, handled from the other radio button. For a given check,
    ''' both handlers must leave the same Type, text and group states.
    ''' </summary>
    Private Sub OnType1CheckedChanged(eventSender As Object, e As EventArgs) Handles SCALINGTYPE_1.CheckedChanged
        If ControlRegistry.EditorFlagScalingsBound Then
            Dim row As DataRow
            row = CType(Me.ScalingsNavigator.BindingSource.Current, DataRowView).Row
            If SCALINGTYPE_1.Checked Then
                If CInt(row("Type")) <> 1 Then
                    row("Type") = 1
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                End If
                Me.SCALING_TYPE.Text = "1"
                Me.Scaling_limits_data_group.Enabled = False
                Me.Scaling_formula_data_group.Enabled = True
            Else
                If CInt(row("Type")) <> 2 Then
                    row("Type") = 2
                    Me.SCALING_TYPE.Text = "2"
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                End If
                Me.SCALING_TYPE.Text = "2"
                Me.Scaling_formula_data_group.Enabled = False
                Me.Scaling_limits_data_group.Enabled = True
            End If

            CalibrationImporter.MarkInvalidLabelPairs(Me.SCALING_G1, Me.SCALING_O1, Me.SCALING_G2, Me.SCALING_O2, CInt(SCALING_TYPE.Text))
            CalibrationImporter.UpdateChangeFlagAndRefresh()
        End If

    End Sub

    ''' <summary>
    ''' Renames the current scaling to nome_scaling and cascades the new ID to rows that reference
    ''' the old one. _isLoading blocks re-entry while the cascade runs and also disables the
    ''' navigator's text box. Each exit path after it is set clears it again.
    ''' </summary>
    Public Sub Validanuovonomescaling(nome_scaling As String)
        With Cursor
            Cursor.Current = Cursors.WaitCursor
        End With

        ' A call arriving while another rename is running returns at once without changing
        ' anything.
        If _isLoading Then
            Exit Sub
        End If
        Me._isLoading = True
        Scalings_Navigator_text.Enabled = Not _isLoading

        Dim new_scaling_name_upper As String = nome_scaling
        Dim riga_posizione_scal = Me.ScalingsNavigator.BindingSource.Position
        ' The old name is read from the list at the binding position, before any row is touched.
        Dim old_scaling_name As String = CType(Me.ScalingsNavigator.BindingSource.List.Item(riga_posizione_scal), DataRowView).Row.Item("ID").ToString


        If new_scaling_name_upper = old_scaling_name Then
            'NOP
            _isLoading = False
            Scalings_Navigator_text.Enabled = Not _isLoading
        Else

            ' A change in letter case only, such as abc to ABC, skips the availability check and
            ' goes straight to the rename. Any other new name must not already be taken in
            ' CalibrationScalings; if it is, message 11 is shown and nothing is changed.
            If new_scaling_name_upper.ToUpper <> old_scaling_name.ToUpper Then
                ' Single quotes are doubled, so a name like O'K gives the filter ID='O''K'.
                Dim w = "ID='" & new_scaling_name_upper.Replace("'", "''") & "'"
                If CalibrationImporter.IsValueAvailable("CalibrationScalings", w, new_scaling_name_upper, old_scaling_name) Then
                    Call Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 11, {""})
                    _isLoading = False
                    Scalings_Navigator_text.Enabled = Not _isLoading
                    Exit Sub
                End If
            End If


            'Righe Di DATABASE
            Dim tc As DataTable

            ' Only tables whose name contains Calibration are scanned, excluding the scalings
            ' table itself. In each one, whichever of the four scaling reference columns exist are
            ' rewritten, and a single row can match in several columns.
            For Each tc In ActiveDevice.CurrentDevice.DeviceDataSet.Tables
                If tc.TableName <> "CalibrationScalings" Then
                    If tc.TableName.Contains("Calibration") Then
                        If tc.Columns.Contains("Var_ScalingID") Then
                            Dim rw As DataRow
                            For Each rw In tc.Rows
                                If StringaNonNull(rw, "Var_ScalingID") = old_scaling_name Then
                                    rw.BeginEdit()
                                    rw.Item("Var_ScalingID") = new_scaling_name_upper
                                    rw.EndEdit()
                                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                End If
                            Next
                        End If

                        If tc.Columns.Contains("BreakPoint1_ScalingID") Then
                            Dim rw As DataRow
                            For Each rw In tc.Rows
                                If StringaNonNull(rw, "BreakPoint1_ScalingID") = old_scaling_name Then
                                    rw.BeginEdit()
                                    rw.Item("BreakPoint1_ScalingID") = new_scaling_name_upper
                                    rw.EndEdit()
                                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                End If
                            Next
                        End If

                        If tc.Columns.Contains("BreakPoint2_ScalingID") Then
                            Dim rw As DataRow
                            For Each rw In tc.Rows
                                If StringaNonNull(rw, "BreakPoint2_ScalingID") = old_scaling_name Then
                                    rw.BeginEdit()
                                    rw.Item("BreakPoint2_ScalingID") = new_scaling_name_upper
                                    rw.EndEdit()
                                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                End If
                            Next
                        End If

                        If tc.Columns.Contains("BreakPoint3_ScalingID") Then
                            Dim rw As DataRow
                            For Each rw In tc.Rows
                                If StringaNonNull(rw, "BreakPoint3_ScalingID") = old_scaling_name Then
                                    rw.BeginEdit()
                                    rw.Item("BreakPoint3_ScalingID") = new_scaling_name_upper
                                    rw.EndEdit()
                                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                End If
                            Next
                        End If
                    End If
                End If
            Next

            ' Channels references are rewritten unconditionally; VirtualChannels references are
            ' rewritten only when the device's data set has that table.
            Dim sv As DataTable = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels")
            Dim rv As DataRow
            For Each rv In sv.Rows
                If StringaNonNull(rv, "Channel_ScalingID") = old_scaling_name Then
                    rv.BeginEdit()
                    rv.Item("Channel_ScalingID") = new_scaling_name_upper
                    rv.EndEdit()
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                End If
            Next
            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("VirtualChannels") Then

                Dim sw As DataTable = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels")
                Dim rw As DataRow
                For Each rw In sw.Rows
                    If StringaNonNull(rw, "VirtualChannel_ScalingID") = old_scaling_name Then
                        rw.BeginEdit()
                        rw.Item("VirtualChannel_ScalingID") = new_scaling_name_upper
                        rw.EndEdit()
                        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                    End If
                Next
            End If

            ' The scaling row is renamed last and is looked up by its old ID. Only the first match
            ' is changed, and the navigator items are then resynchronised with the renamed row.
            Dim righe_nome_scaling() As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings").Select("ID='" & old_scaling_name.Replace("'", "''") & "'")
            If righe_nome_scaling.Length > 0 Then
                With righe_nome_scaling(0)
                    .BeginEdit()
                    .Item("ID") = nome_scaling
                    .EndEdit()
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                    CalibrationImporter.SyncNavigatorItemsWithPrefixes()
                End With
            End If

            ' One refresh runs after all edits rather than one per changed row.
            CalibrationImporter.UpdateChangeFlagAndRefresh()

            _isLoading = False
            Scalings_Navigator_text.Enabled = Not _isLoading
        End If
    End Sub

    ''' <summary>
    ''' Deletes the current scaling only when no linked object is found. Otherwise, message 13 lists
    ''' the linked objects' names and the row stays.
    ''' </summary>
    Private Sub Scalings_Navigator_Elimina_Click(eventSender As Object, e As EventArgs) Handles Scalings_Navigator_Elimina.Click
        Dim tablename As String = "CalibrationScalings"
        If Not ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains(tablename) Then Exit Sub

        If Me.ScalingsNavigator.BindingSource.List.Count > 0 Then

            ' After this call every row is Unchanged, so row.Delete below marks the row Deleted
            ' and the second AcceptChanges removes it from the table.
            ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()

            Dim row As DataRow = CType(Me.ScalingsNavigator.BindingSource.Current, DataRowView).Row
            Dim varname As String = row.Item("ID")
            Dim messaggio As String = ""

            Dim righe_pid_collegate As New List(Of Fata)


            With ActiveDevice.CurrentDevice
                ' ListaOggettiCollegatiAQuestaScalatura fills the list that is passed in, and its
                ' count alone decides between refusing and deleting.
                ListaOggettiCollegatiAQuestaScalatura(.DeviceDataSet, varname, righe_pid_collegate)
            End With

            Dim vuoto As Boolean = (righe_pid_collegate.Count = 0)
            If Not vuoto Then
                ' VB array bounds are upper indexes, so Count - 1 gives Count slots. Two linked
                ' objects A and B produce the text "A B" after a line break in the message.
                Dim nomi(righe_pid_collegate.Count - 1) As String
                Dim i As Integer = 0
                Dim fa As Fata
                For Each fa In righe_pid_collegate
                    nomi(i) = fa.FactoryName
                    i += 1
                Next
                messaggio = Join(nomi, " ")
                Call Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 13, {vbCrLf & messaggio})
            Else

                row.Delete()

                ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()
                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                CalibrationImporter.UpdateChangeFlagAndRefresh()
                CalibrationImporter.SyncNavigatorItemsWithPrefixes()
                ' Once the row is gone, the related-objects list and the scalings view are rebuilt
                ' so neither still shows the deleted scaling.
                AggiornaListaScalingCollegati()
                RefreshScalingsView()
            End If
        End If
    End Sub

End Class
End Namespace
