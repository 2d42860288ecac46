' Keeps the ELF symbols check form's tabs and control states in step with the current device
' table, the selected row and the search mode. Switching to prefix search rebuilds the two tab
' pages and moves the structured variable list and the brute search panel back onto them, with
' _isRebuildingTabs set for the whole rebuild. Several helpers show or enable the max-size
' checkbox, the array portion scrollbar and the layout size only when
' CalibrationImporter.IsExported is true and the page named "Strutturata" is selected. For the
' current row, the type list is filtered by table name and single-value byte size, and
' ApplyDimensionsLayout then sizes the dimension columns for the chosen type.
Imports ECTDbClassLibrary
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports GallaNor.CommonModuleAC
Imports DeviceCalibration
Imports DeviceContext
Imports DeviceEditorControlRegistry

Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck
    Inherits Form

    '-----------------------------------------
    '-----------------------------------------


    Private Sub SearchModePrefix_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchModePrefix.CheckedChanged

        If SearchModePrefix.Checked Then
            ' The flag stays set until after the database refresh below, so it covers that call as
            ' well as the page swap.
            _isRebuildingTabs = True

            ' The pages are copied to a separate list so they can still be reached for cleanup
            ' after the collection is cleared.
            Dim oldPages As New System.Collections.Generic.List(Of TabPage)
            For Each oldPage As TabPage In ListsTabControl.TabPages
                oldPages.Add(oldPage)
            Next
            ' Controls.Clear detaches the first page's children without disposing them. This call
            ' needs at least one existing page.
            ListsTabControl.TabPages(0).Controls.Clear()
            ListsTabControl.TabPages.Clear()
            For Each oldPage As TabPage In oldPages
                ' The shared search panel is detached before Dispose so that disposing the old
                ' page does not also dispose the panel, which is reused on the new second page.
                oldPage.Controls.Remove(_bruteSearchPanel)
                oldPage.Dispose()
            Next
            ' Add(key, text) sets each page's Name to the key, so "Strutturata" is the name the
            ' visibility checks compare against. Only the visible caption comes from the localized
            ' menu text.
            ListsTabControl.TabPages.Add("Strutturata", VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TAB0", Nothing))
            ListsTabControl.TabPages.Add("Completa", VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TAB1", Nothing))
            ListsTabControl.TabPages(0).Controls.Add(_elfVariables)
            _elfVariables.Dock = DockStyle.Fill
            ListsTabControl.TabPages(1).Controls.Add(_bruteSearchPanel)
            _bruteSearchPanel.Dock = DockStyle.Fill
            AggiornaUIDaDatabase(True)
            _isRebuildingTabs = False
            GetToolTipComponent().SetToolTip(NewName, VoceDiDatabaseMenu(SharedVars, "ToolTip", "PREFIX", Nothing))
        End If
    End Sub

    Private Sub frmELFSymbolsCheck_UseMaxSize_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles frmELFSymbolsCheck_UseMaxSize.CheckedChanged

        ' Nothing is done on an empty grid, because the code below reads CurrentRow.
        If CurrentTableGrid.Rows.Count = 0 Then Exit Sub

        ' The scrollbar is disabled up front and re-enabled, if allowed, by
        ' VerificaAbilitazioneArrayPortionScrollBar at the end.
        ArrayPortionScrollbar.Enabled = False
        ' The importer is updated only when the checkbox really differs from its setting, so
        ' repeated events do not reset the scrollbar.
        If CalibrationImporter.UseSharedAxes <> frmELFSymbolsCheck_UseMaxSize.Checked Then
            CalibrationImporter.UseSharedAxes = frmELFSymbolsCheck_UseMaxSize.Checked
            ' _isErrorsVisible becomes true when the new setting differs from the UseMaxSize value
            ' stored in the current grid row.
            _isErrorsVisible = CalibrationImporter.UseSharedAxes <> CBool(CurrentTableGrid.CurrentRow.Cells("UseMaxSize").Value)
            ' Shared axes always use the full extent, so the scrollbar is pushed to its maximum.
            If CalibrationImporter.UseSharedAxes Then ArrayPortionScrollbar.Value = ArrayPortionScrollbar.Maximum
        End If
        ' The size is RetryCount times the scrollbar value. For example, 4 × 10 gives "40". Trim
        ' removes the leading space that Str adds to positive numbers. The text is compared before
        ' it is assigned, so SizeLab_TextChanged fires only on a real change.
        If SizeLab.Text <> Trim(Str(CalibrationImporter.RetryCount * ArrayPortionScrollbar.Value)) Then
            SizeLab.Text = Trim(Str(CalibrationImporter.RetryCount * ArrayPortionScrollbar.Value))
        End If
        SistemaAspettoArrayPortionScrollBarESize()

        VerificaAbilitazioneArrayPortionScrollBar()
        VerificaAbilitazioneComandoAggiorna()
    End Sub


    Private Sub OnFormVisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged

        If Visible Then
            ' _isLoaded is cleared at once, so the saved position, size and window state are
            ' restored only the first time the form becomes visible after loading.
            If _isLoaded Then
                _isLoaded = False
                ReloadFormPositionSizeState(Me)
                ' The window state is copied from SharedVars.CurrentForm rather than taken from
                ' the restored settings.
                WindowState = SharedVars.CurrentForm.WindowState
                _formStateApplied = False
            End If
        End If

        VerificaAbilitazioneArrayPortionScrollBar()

    End Sub

    Private Sub SizeLab_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SizeLab.TextChanged

        Try
            ' Without a binding source or a current record there is no stored size to compare
            ' against.
            If MyObjectsNavigator.BindingSource Is Nothing Then Exit Sub
            If MyObjectsNavigator.BindingSource.Current Is Nothing Then Exit Sub

            Dim MyRow As DataRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
            ' _isNameChanged is true when the displayed size differs from the row's
            ' Brute_Colonna_VAR_size value. Non-numeric label text makes CInt throw, and the empty
            ' Catch absorbs that.
            _isNameChanged = CInt(SizeLab.Text) <> CInt(MyRow(FrmELFSymbolsCheck.Brute_Colonna_VAR_size))

            VerificaAbilitazioneComandoAggiorna()
            UpdateSizeResult()
        Catch
            'Non faccio nulla ma evito il blocco programma
        End Try
    End Sub

    Public Sub VerificavisibilityLayoutSize()
        ' LayoutSize is shown only while the structured tab is selected.
        LayoutSize.Visible = (ListsTabControl.SelectedTab.Name = "Strutturata")
    End Sub

    Public Sub VerificavisibilityUseMaxSize()
        ' The checkbox can appear only if the grid has a UseMaxSize column, because other handlers
        ' read that cell from the current row.
        If CurrentTableGrid.Columns.Contains("UseMaxSize") Then
            frmELFSymbolsCheck_UseMaxSize.Visible = (CalibrationImporter.IsExported And ListsTabControl.SelectedTab.Name = "Strutturata")
        Else
            frmELFSymbolsCheck_UseMaxSize.Visible = False
        End If
    End Sub

    Public Sub VerificaVisibilityArrayPortionScrollBar()
        ' The scrollbar is shown under the same conditions as the max-size checkbox, except that
        ' the column check is not needed here.
        ArrayPortionScrollbar.Visible = (CalibrationImporter.IsExported And ListsTabControl.SelectedTab.Name = "Strutturata")
    End Sub


    Public Sub VerificaAbilitazioneArrayPortionScrollBar()
        ' The scrollbar can be moved only for exported data that does not use shared axes. With
        ' shared axes it stays pinned at its maximum.
        ArrayPortionScrollbar.Enabled = (CalibrationImporter.IsExported And (Not CalibrationImporter.UseSharedAxes))
    End Sub


    Public Sub VerificaAbilitazioneComandoAggiorna()
    End Sub

    Public Sub ConfermaMaxresult()
        ' The list is refreshed for the name currently typed in NewName, with False as the second
        ' argument.
        Dim NomeVar As String = NewName.Text
        AggiornaListaVariabili(NomeVar, False)
    End Sub


    Public Sub NameSearchGroupVisibility()

        ' The name search group is shown only when the grid has rows and a current row. The add
        ' and delete buttons call this so the group follows the row count.
        NameSearchGroupBox.Visible = CurrentTableGrid.Rows.Count > 0 And CurrentTableGrid.CurrentRow IsNot Nothing

    End Sub

    Private Sub BindingNavigatorAddNewItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BindingNavigatorAddNewItem.Click
        NameSearchGroupVisibility()
    End Sub

    Private Sub BindingNavigatorDeleteItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BindingNavigatorDeleteItem.Click
        NameSearchGroupVisibility()
    End Sub

    ''--------------------------------------
    Public Sub AggiornaTipoInLista()

        Dim r As DataRow
        ' This needs a current record. Without one, reading Row on the Nothing cast fails.
        r = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row

        Dim nbytesinglevalue As Integer = CInt(r.Item("NByteSingleValue"))
        Dim type As Integer = CInt(r.Item("Type"))

        AggiornaTipoInListaCode(nbytesinglevalue, type)

    End Sub

    Public Sub AggiornaTipoInListaCode(ByVal nbytesinglevalue As Integer, ByVal type As Integer)

        ' TYPES_LIST.Enabled works as a busy flag. While an update runs the list is disabled, so a
        ' nested call made by binding or row refresh below does nothing. The list is re-enabled at
        ' the end.
        If TYPES_LIST.Enabled Then
            TYPES_LIST.Enabled = False
            BreakPoint1_Count.Enabled = False
            BreakPoint2_Count.Enabled = False
            ' The Channels table has no type choice or dimensions, so both controls are hidden and
            ' nothing is bound.
            If ActiveDevice.CurrentDevice.ELFCheck_Table.TableName = "Channels" Then
                TYPES_LIST.Visible = False
                Dimensionslayout.Visible = False
            Else
                TYPES_LIST.Visible = True
                If ActiveDevice.CurrentDevice.ELFCheck_Table.TableName = "CalibrationValues" Then
                    BindComboBox(ActiveDevice.CurrentDevice.ValuesTypes, TYPES_LIST)
                    Dimensionslayout.Visible = False
                Else
                    ' The allowed type IDs depend on the byte size of one value. For
                    ' CalibrationCurves, size 1 allows 02, 07, 62, 67 and 72, size 2 allows 04, 64
                    ' and 74, and any other size allows the union of both sets.
                    Select Case nbytesinglevalue
                        Case 1
                            Select Case ActiveDevice.CurrentDevice.ELFCheck_Table.TableName
                                Case "CalibrationSharedAxes"
                                    ' Each branch filters the device's type view by an ID set,
                                    ' then binds that same view to the combo box.
                                    ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='60')", ActiveDevice.CurrentDevice.SharedAxesTypes)
                                    BindComboBox(ActiveDevice.CurrentDevice.SharedAxesTypes, TYPES_LIST)
                                Case "CalibrationCurves"
                                    ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='02' OR ID='07' OR ID='62' OR ID='67' OR ID='72')", ActiveDevice.CurrentDevice.CurvesTypes)
                                    BindComboBox(ActiveDevice.CurrentDevice.CurvesTypes, TYPES_LIST)
                                Case "CalibrationMaps"
                                    ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='03' OR ID='08' OR ID='63' OR ID='68' OR ID='73' OR ID='73')", ActiveDevice.CurrentDevice.MapsTypes)
                                    BindComboBox(ActiveDevice.CurrentDevice.MapsTypes, TYPES_LIST)
                                Case "CalibrationCuboids"
                                    ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='03')", ActiveDevice.CurrentDevice.CuboidsTypes)
                                    BindComboBox(ActiveDevice.CurrentDevice.CuboidsTypes, TYPES_LIST)
                            End Select
                        Case 2
                            Select Case ActiveDevice.CurrentDevice.ELFCheck_Table.TableName
                                Case "CalibrationSharedAxes"
                                    ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='61')", ActiveDevice.CurrentDevice.SharedAxesTypes)
                                    BindComboBox(ActiveDevice.CurrentDevice.SharedAxesTypes, TYPES_LIST)
                                Case "CalibrationCurves"
                                    ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='04' OR ID='64' OR ID='74')", ActiveDevice.CurrentDevice.CurvesTypes)
                                    BindComboBox(ActiveDevice.CurrentDevice.CurvesTypes, TYPES_LIST)
                                Case "CalibrationMaps"
                                    ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='05' OR ID='65' OR ID='75')", ActiveDevice.CurrentDevice.MapsTypes)
                                    BindComboBox(ActiveDevice.CurrentDevice.MapsTypes, TYPES_LIST)
                                Case "CalibrationCuboids"
                                    ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='05')", ActiveDevice.CurrentDevice.CuboidsTypes)
                                    BindComboBox(ActiveDevice.CurrentDevice.CuboidsTypes, TYPES_LIST)
                            End Select
                        Case Else
                            Select Case ActiveDevice.CurrentDevice.ELFCheck_Table.TableName
                                Case "CalibrationSharedAxes"
                                    ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='60' OR ID='61')", ActiveDevice.CurrentDevice.SharedAxesTypes)
                                    BindComboBox(ActiveDevice.CurrentDevice.SharedAxesTypes, TYPES_LIST)
                                Case "CalibrationCurves"
                                    ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='02' OR ID='04' OR ID='07' OR ID='62' OR ID='64' OR ID='67' OR ID='72' OR ID='74')", ActiveDevice.CurrentDevice.CurvesTypes)
                                    BindComboBox(ActiveDevice.CurrentDevice.CurvesTypes, TYPES_LIST)
                                Case "CalibrationMaps"
                                    ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='03' OR ID='05' OR ID='08' OR ID='63' OR ID='65' OR ID='68' OR ID='73' OR ID='75')", ActiveDevice.CurrentDevice.MapsTypes)
                                    BindComboBox(ActiveDevice.CurrentDevice.MapsTypes, TYPES_LIST)
                                Case "CalibrationCuboids"
                                    ActiveDevice.CurrentDevice.ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ControlRegistry.BackupData, "(Type='CalibrationObjectType') AND (ID='03' OR ID='05')", ActiveDevice.CurrentDevice.CuboidsTypes)
                                    BindComboBox(ActiveDevice.CurrentDevice.CuboidsTypes, TYPES_LIST)
                            End Select
                    End Select
                    ' Fields and the size result are refreshed only for table kinds whose type
                    ' list depends on the byte size.
                    PopulateFieldsFromCurrentRow()
                    UpdateSizeResult()
                End If
                Try
                    Dim dv As DataView = TYPES_LIST.DataSource
                    Dim dt As DataTable = dv.ToTable
                    ' The row's numeric type is padded to two digits to match the string IDs. For
                    ' example, type 2 becomes the filter ID = '02'.
                    Dim Rows() As DataRow = dt.Select(String.Concat("ID = '", type.ToString.Trim.PadLeft(2, "0"c), "'"))
                    ' With exactly one match that type is selected. Otherwise the first listed
                    ' type is used as a fallback.
                    If Rows.Length = 1 Then
                        TYPES_LIST.SelectedValue = Rows(0).Item("ID")
                    Else
                        TYPES_LIST.SelectedValue = dt.Rows(0).Item("ID")
                    End If
                Catch ex As Exception
                    SuperDebugPrintError(ex.Message)
                End Try
            End If
            BreakPoint1_Count.Enabled = True
            BreakPoint2_Count.Enabled = True
            TYPES_LIST.Enabled = True
        End If

    End Sub

    Private Sub ApplyDimensionsLayout()

        Dim r As DataRow
        ' Like AggiornaTipoInLista, this requires a current record in the binding source.
        r = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row

        Dim nbytesinglevalue As Integer = CInt(r.Item("NByteSingleValue"))
        ' The selected ID string, such as "72", is converted to a number so it can be matched
        ' against the numeric cases below.
        Dim newtype As Integer = CInt(TYPES_LIST.SelectedValue)

        Select Case ActiveDevice.CurrentDevice.ELFCheck_Table.TableName

            Case "CalibrationSharedAxes"
                ' A width of 0 hides a column. Shared axes keep only the first dimension columns,
                ' so columns 2 to 9 are collapsed and only the first breakpoint count is editable.
                Dimensionslayout.ColumnStyles(2).Width = 0
                Dimensionslayout.ColumnStyles(3).Width = 0
                Dimensionslayout.ColumnStyles(4).Width = 0
                Dimensionslayout.ColumnStyles(5).Width = 0
                Dimensionslayout.ColumnStyles(6).Width = 0
                Dimensionslayout.ColumnStyles(7).Width = 0
                Dimensionslayout.ColumnStyles(8).Width = 0
                Dimensionslayout.ColumnStyles(9).Width = 0
                BreakPoint1_Count.Enabled = True
                BreakPoint2_Count.Enabled = False
                Dimensionslayout.Visible = True
                TypeLayout.ColumnStyles(2).Width = 0
                Exit Sub

            Case "CalibrationCurves"
                ' Curves have one dimension, so columns 2, 3, 6 and 7 are collapsed and only the
                ' first breakpoint count stays enabled.
                Dimensionslayout.ColumnStyles(2).Width = 0
                Dimensionslayout.ColumnStyles(3).Width = 0
                Dimensionslayout.ColumnStyles(6).Width = 0
                Dimensionslayout.ColumnStyles(7).Width = 0
                BreakPoint1_Count.Enabled = True
                BreakPoint2_Count.Enabled = False
                ' Types 72 and 74 show the dimensions, types 62, 64 and 67 hide them, and any
                ' other type shows them. TypeLayout column 2 is widened to 30 only for that last
                ' group when a value takes at most one byte.
                Select Case newtype
                    Case 72, 74
                        Dimensionslayout.Visible = True
                        TypeLayout.ColumnStyles(2).Width = 0
                    Case 62, 64, 67
                        Dimensionslayout.Visible = False
                        TypeLayout.ColumnStyles(2).Width = 0
                    Case Else
                        Dimensionslayout.Visible = True
                        If nbytesinglevalue <= 1 Then
                            TypeLayout.ColumnStyles(2).Width = 30
                        Else
                            TypeLayout.ColumnStyles(2).Width = 0
                        End If
                End Select
                Exit Sub

            Case "CalibrationMaps", "CalibrationCuboids"
                ' Maps and cuboids restore the columns that curves collapse, to widths 18, 18, 18
                ' and 13, and enable both breakpoint counts.
                Dimensionslayout.ColumnStyles(2).Width = 18
                Dimensionslayout.ColumnStyles(3).Width = 18
                Dimensionslayout.ColumnStyles(6).Width = 18
                Dimensionslayout.ColumnStyles(7).Width = 13
                BreakPoint1_Count.Enabled = True
                BreakPoint2_Count.Enabled = True
                Select Case newtype
                    ' The same rule as for curves applies here with types 73 and 75 and types 63,
                    ' 65 and 68, including the 30-wide column for one-byte values.
                    Case 73, 75
                        Dimensionslayout.Visible = True
                        TypeLayout.ColumnStyles(2).Width = 0
                    Case 63, 65, 68
                        Dimensionslayout.Visible = False
                        TypeLayout.ColumnStyles(2).Width = 0
                    Case Else
                        Dimensionslayout.Visible = True
                        If nbytesinglevalue <= 1 Then
                            TypeLayout.ColumnStyles(2).Width = 30
                        Else
                            TypeLayout.ColumnStyles(2).Width = 0
                        End If
                End Select
                Exit Sub

            Case "CalibrationValues"
                BreakPoint1_Count.Enabled = False
                BreakPoint2_Count.Enabled = False
                ' For single values, both dimensions and the extra type column are hidden, but the
                ' type layout itself stays visible.
                Dimensionslayout.Visible = False
                TypeLayout.ColumnStyles(2).Width = 0
                Exit Sub

            Case Else
                BreakPoint1_Count.Enabled = False
                BreakPoint2_Count.Enabled = False
                Dimensionslayout.Visible = False
                ' For any other table, Channels included, the whole type layout is hidden rather
                ' than just its extra column.
                TypeLayout.Visible = False
                Exit Sub

        End Select

    End Sub

End Class
End Namespace
