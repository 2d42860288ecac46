' Deletes channel rows and copies field values between channels in the device editor's channel
' grid, working on the "Channels" table of the active device's data set. DeleteSelectedChannels
' removes rows and then closes gaps in TabAdr. It commits the table, rebuilds the derived data and
' revalidates, with the grid hidden while this runs. InheritChannelFields gathers target rows from
' the selected cells and builds a trimmed field list and a list of candidate source channels for a
' modal dialog. It then writes the chosen inheritable fields from the picked source into each
' target. Both methods hold ControlRegistry.EditorFlagUpdatingRows true while they change rows,
' and clear it before a normal return; the early exits that come before it is raised leave it
' alone.
Imports GallaNor.CommonModuleAC
Imports LandaVik.DataSetUtilitiesModule
Imports IxneLor.FormAndControlModule
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports ECTDbClassLibrary
Imports DeviceContext
Imports DeviceCalibration
Imports DeviceEditorControlRegistry
Imports ElfSymbolValidation
Imports DeviceEditor.Validation

Namespace IxdeLio
Partial Public Class ChannelsControl
    Inherits System.Windows.Forms.UserControl

#Region " Eliminazione canali selezionati "
    Private Sub DeleteSelectedChannels()
        ' Nothing happens without channels in the list or without a current channel row; both
        ' checks run before any flag or grid state is touched.
        If ChannelsNavigator.BindingSource.List.Count = 0 Then Return
        Dim CurrentChannelRow As DataRow = CalibrationImporter.GetCurrentChannelRow()
        If CurrentChannelRow Is Nothing Then Return
        Dim CurrentRowPosition As Integer
        Dim EventsState As Boolean
        If Not ActiveDevice.CurrentDevice.ElfOriented Then
            ' Outside ELF mode, only the last channel in the list can be deleted; for any other
            ' position the user gets message 29 and nothing changes. This check runs before
            ' EditorFlagUpdatingRows is set, so returning here leaves that flag untouched.
            If Not ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Position = ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Count - 1 Then
                'messaggio
                Dim s() As String = {""}
                ' The message gets a single empty parameter, and the method returns without
                ' touching the grid or the table.
                ECTDbClassLibrary.CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 29, s)
                Return
            End If
        End If
        ' From here on every path reaches the final statement, which clears this flag again.
        ControlRegistry.EditorFlagUpdatingRows = True
        CalibrationImporter.EndGridEdit(CHANNELS_ALL)
        ' The position is read before anything is deleted; in ELF mode it is kept as the pending
        ' selection only when the user confirms.
        CurrentRowPosition = ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Position
        If Not ActiveDevice.CurrentDevice.ElfOriented Then
            DeleteCurrentChannel()
        Else
            ' Distinct underlying DataRows are collected from both selected cells and selected
            ' rows. For example, three cells of row A plus the whole of row B give the list {A, B}
            ' and a count of 2.
            Dim SelectedChannelRows As New List(Of DataRow)
            For Each GCell As DevComponents.DotNetBar.SuperGrid.GridCell In CHANNELS_ALL.PrimaryGrid.SelectedCells
                Dim CHRow As DataRow = CType(GCell.GridRow.DataItem, DataRowView).Row
                If Not SelectedChannelRows.Contains(CHRow) Then
                    SelectedChannelRows.Add(CHRow)
                End If
            Next
            For Each GRow As DevComponents.DotNetBar.SuperGrid.GridRow In CHANNELS_ALL.PrimaryGrid.SelectedRows
                Dim CHRow As DataRow = CType(GRow.DataItem, DataRowView).Row
                If Not SelectedChannelRows.Contains(CHRow) Then
                    SelectedChannelRows.Add(CHRow)
                End If
            Next
            ' The count is the only message parameter; DefaultButton2 makes No the default answer,
            ' so pressing Enter deletes nothing.
            Dim MsgParams(-1) As String
            ReDim Preserve MsgParams(0)
            MsgParams(0) = CStr(SelectedChannelRows.Count)
            If ECTDbClassLibrary.CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 3, MsgParams) = MsgBoxResult.Yes Then
                _pendingSelectIndex = CurrentRowPosition
                For Each DR As DataRow In SelectedChannelRows
                    ' The RowState test skips rows already marked deleted, so a row is never
                    ' deleted twice.
                    If Not DR.RowState = DataRowState.Deleted Then DR.Delete()
                Next
                ' AcceptChanges makes the deletions final, so the renumbering below only sees
                ' surviving rows.
                ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").AcceptChanges()
            End If
        End If
        ' The grid stays hidden while the table is renumbered and refreshed, and is shown again
        ' just before the flag is cleared.
        ControlRegistry.GetChannels().Visible = False
        ' Renumbering runs only when the table has a TabAdr column; the accept just before it
        ' clears pending changes so the loop indexes the committed rows.
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Columns.Contains("TabAdr") Then
            ' ExchangeFillingControlsFlag(True) returns the previous value, which is restored right after.
            ' Callers that had already set the flag keep their state.
            EventsState = CalibrationImporter.ExchangeFillingControlsFlag(True)
            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").AcceptChanges()
            CalibrationImporter.ExchangeFillingControlsFlag(EventsState)
            ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
            ' Each row's TabAdr is set to its index, and only mismatched values are written. For
            ' example, rows holding 0, 1 and 3 after channel 2 is gone become 0, 1 and 2.
            For i As Integer = 0 To ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Rows.Count - 1
                If Not CInt(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Rows(i).Item("TabAdr")) = i Then
                    ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Rows(i).Item("TabAdr") = i
                End If
            Next
        End If
        ' This second accept commits the TabAdr writes, with the filling flag raised and then
        ' restored as before.
        EventsState = CalibrationImporter.ExchangeFillingControlsFlag(True)
        ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").AcceptChanges()
        CalibrationImporter.ExchangeFillingControlsFlag(EventsState)
        ' The derived data is rebuilt only after the table is committed, so it reflects the final
        ' rows and addresses.
        ActiveDevice.CurrentDevice.CreaMappaITS()
        CalibrationImporter.RefreshChannelsGroups()
        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
        CalibrationImporter.UpdateChangeFlagAndRefresh()
        If ActiveDevice.CurrentDevice.ElfOriented Then
            ' ELF validation runs before the field re-examination, and the validation tab icons
            ' are refreshed only in ELF mode.
            ElfValidationWorkflow.ValidateActiveElf(False, "", False)
        End If
        ActiveDevice.CurrentDevice.RiesaminaContenutoCampiChannels(ActiveDevice.CurrentDevice.ElfOriented, True)
        If ActiveDevice.CurrentDevice.ElfOriented Then CalibrationValidationUi.UpdateValidationTabIcons()
        ControlRegistry.GetChannels().Visible = True
        Me.Focus()
        ControlRegistry.EditorFlagUpdatingRows = False
    End Sub
#End Region


#Region " Void per bottone ereditarietà dati da ... (ToolStripMenuItemEreditaDaSorgente) "
    ''' <summary>
    ''' Lets the user pick one source channel and a set of fields in a dialog, then copies those
    ''' fields into every channel with a selected cell. Channels touched only through selected rows,
    ''' with no selected cell, are not targets here.
    ''' </summary>
    Private Sub InheritChannelFields()
        With Me
            ' These two early returns happen before EditorFlagUpdatingRows is raised.
            If ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Count = 0 Then Return
            If CHANNELS_ALL.PrimaryGrid.SelectedCellCount = 0 Then Return
            ' Targets are keyed by TabAdr, so several selected cells in the same channel give one
            ' entry.
            Dim myTabAndWidth As New Dictionary(Of Integer, DataRow)
            For Each GCell As DevComponents.DotNetBar.SuperGrid.GridCell In CHANNELS_ALL.PrimaryGrid.SelectedCells
                Dim GRow As DevComponents.DotNetBar.SuperGrid.GridRow = GCell.GridRow
                Dim RV As DataRowView = CType(GRow.DataItem, DataRowView)
                Dim CHRow As DataRow = RV.Row
                If Not myTabAndWidth.ContainsKey(CInt(RV.Item("TabAdr"))) Then myTabAndWidth.Add(CInt(RV.Item("TabAdr")), CHRow)
            Next
            ' The flag is cleared again both on the no-candidates exit and at the end.
            ControlRegistry.EditorFlagUpdatingRows = True

            Dim VariableDataRow(-1) As DataRow

            Dim TheFrmListaOggettiDaEreditare As New FrmListaOggettiDaEreditare
            Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, TheFrmListaOggettiDaEreditare, "frmListaStringhePlain", True)
            TheFrmListaOggettiDaEreditare.Text = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LISTTITLE_SOURCE")
            TheFrmListaOggettiDaEreditare.My_FieldList = New DataTable
            ' The field settings are copied, so removing rows below only affects the dialog's own
            ' list.
            TheFrmListaOggettiDaEreditare.My_FieldList = ControlRegistry.DeviceEditorSetting.Tables("Channels_FieldSettings").Copy
            'traduco
            TheFrmListaOggettiDaEreditare.My_FieldList.Columns.Add("TranslatedName", Type.GetType("System.String"))
            For Each RR As DataRow In TheFrmListaOggettiDaEreditare.My_FieldList.Rows
                RR("TranslatedName") = CalibrationImporter.LocalizeFieldLabel("Channels", CStr(RR.Item("Name")))
            Next
            ' Each pass deletes at most one row and leaves the For Each, because changing the Rows
            ' collection during enumeration would throw. AcceptChanges then drops the deleted row,
            ' and the loop repeats until a full pass removes nothing.
            Dim FLTrovato As Boolean
            Do
                FLTrovato = False
                For Each RF As DataRow In TheFrmListaOggettiDaEreditare.My_FieldList.Rows
                    ' Fields that have no matching column in the Channels table are removed.
                    If Not ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Columns.Contains(CStr(RF.Item("Name"))) Then
                        RF.Delete()
                        FLTrovato = True
                        Exit For
                    End If
                Next
                TheFrmListaOggettiDaEreditare.My_FieldList.AcceptChanges()
            Loop While FLTrovato
            ' Without a datalogger table, the three logger fields are never offered.
            If Not CalibrationImporter.HasDataloggerTable() Then
                Do
                    FLTrovato = False
                    Dim test As DataRow
                    For Each test In TheFrmListaOggettiDaEreditare.My_FieldList.Rows
                        Select Case CStr(test.Item("Name"))
                            Case "Logger", "LoggerMaxPer", "LoggerNBytes"
                                test.Delete()
                                FLTrovato = True
                                Exit For
                        End Select
                    Next
                    TheFrmListaOggettiDaEreditare.My_FieldList.AcceptChanges()
                Loop While FLTrovato
            End If

            If ActiveDevice.CurrentDevice.ElfOriented Then
                ' ACondizione is true only when both array columns exist and every target row has
                ' IsArray set; it decides whether UseMaxSize stays in the list.
                Dim ACondizione As Boolean = False
                If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Columns.Contains("IsArray") And ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Columns.Contains("UseMaxSize") Then
                    ACondizione = True
                    For Each kvp As KeyValuePair(Of Integer, DataRow) In myTabAndWidth
                        If Not CBool(kvp.Value.Item("IsArray")) Then
                            ACondizione = False
                            Exit For
                        End If
                    Next
                End If
                Do
                    FLTrovato = False
                    For Each RF As DataRow In TheFrmListaOggettiDaEreditare.My_FieldList.Rows
                        Select Case CStr(RF.Item("Name"))
                            ' In ELF mode the listed identity, address and type fields are always
                            ' removed from the inheritable list.
                            Case "FactoryName", "Address", "TabAdr", "NByte", "NByteSingleValue", "Signed", "ELFVarType", "Source", "Min", "Max", "Validated", "IsArray"
                                RF.Delete()
                                FLTrovato = True
                                Exit For
                            Case "UseMaxSize"
                                If Not ACondizione Then
                                    RF.Delete()
                                    FLTrovato = True
                                    Exit For
                                End If
                        End Select
                    Next
                    TheFrmListaOggettiDaEreditare.My_FieldList.AcceptChanges()
                Loop While FLTrovato
            Else
                Dim test As DataRow
                Do
                    FLTrovato = False
                    For Each test In TheFrmListaOggettiDaEreditare.My_FieldList.Rows
                        Select Case CStr(test.Item("Name"))
                            ' Outside ELF mode the ELF-only fields and the export and oscilloscope
                            ' fields are removed instead.
                            Case "Validated", "IsArray", "UseMaxSize", "ELFVarType", "Source", "Exportable", "Oscilloscope"
                                test.Delete()
                                FLTrovato = True
                                Exit For
                        End Select
                    Next
                    TheFrmListaOggettiDaEreditare.My_FieldList.AcceptChanges()
                Loop While FLTrovato
            End If

            ' Each row of the 3×2 array pairs a column of the field list with its localized
            ' header: Inheritable, TranslatedName and Content.
            TheFrmListaOggettiDaEreditare.My_FieldColumnNamesToShow = New String(2, 1) {}
            TheFrmListaOggettiDaEreditare.My_FieldColumnNamesToShow(0, 0) = "Inheritable"
            TheFrmListaOggettiDaEreditare.My_FieldColumnNamesToShow(0, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LIST_FIELDLIST_INHERITABLE")
            TheFrmListaOggettiDaEreditare.My_FieldColumnNamesToShow(1, 0) = "TranslatedName"
            TheFrmListaOggettiDaEreditare.My_FieldColumnNamesToShow(1, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LIST_FIELDLIST_FIELDNAME")
            TheFrmListaOggettiDaEreditare.My_FieldColumnNamesToShow(2, 0) = "Content"
            TheFrmListaOggettiDaEreditare.My_FieldColumnNamesToShow(2, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LIST_FIELDLIST_CONTENT")
            ' CaricaCampi is called only after the field list and its column headers are set.
            TheFrmListaOggettiDaEreditare.CaricaCampi()
            TheFrmListaOggettiDaEreditare.My_RecordsCount = 0
            TheFrmListaOggettiDaEreditare.My_Record = Nothing
            TheFrmListaOggettiDaEreditare.My_List = New DataTable
            ' Candidates must have a non-empty FactoryName. In ELF mode the filter becomes
            ' "(FactoryName <> '') AND (Validated=true)".
            Dim RowFilter_AddOn As String = "(" & "FactoryName" & " <> '')"
            If ActiveDevice.CurrentDevice.ElfOriented Then
                RowFilter_AddOn &= " AND (" & "Validated" & "=true)"
            End If
            TheFrmListaOggettiDaEreditare.My_VariableListRowfilter = ""
            ' The candidate list is a copy of the Channels table, so removing rows from it leaves
            ' the device data untouched.
            TheFrmListaOggettiDaEreditare.My_List = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Copy
            DataTableSelect(TheFrmListaOggettiDaEreditare.My_List, RowFilter_AddOn)
            ' Each target's own row is dropped from the candidates, so a channel cannot be its own
            ' source; only the first match per TabAdr is removed.
            For Each kvp As KeyValuePair(Of Integer, DataRow) In myTabAndWidth
                Dim myKey As Integer = kvp.Key
                Dim myRows() As DataRow = TheFrmListaOggettiDaEreditare.My_List.Select("TabAdr" & "=" & myKey.ToString.Trim)
                If myRows.Length > 0 Then
                    TheFrmListaOggettiDaEreditare.My_List.Rows.Remove(myRows(0))
                End If
            Next
            TheFrmListaOggettiDaEreditare.My_List.AcceptChanges()
            ' When no candidate is left, the dialog is disposed and the method returns without
            ' showing it.
            If TheFrmListaOggettiDaEreditare.My_List.Rows.Count = 0 Then
                TheFrmListaOggettiDaEreditare.Dispose()
                ControlRegistry.EditorFlagUpdatingRows = False
                Return
            End If
            TheFrmListaOggettiDaEreditare.My_ColumnNameToSort = "FactoryName"
            If ActiveDevice.CurrentDevice.ElfOriented Then
                ' In ELF mode the variable list shows only FactoryName; otherwise it shows TabAdr
                ' followed by FactoryName.
                TheFrmListaOggettiDaEreditare.My_ColumnNamesToShowInTheVariableList = New String(0, 1) {}
                TheFrmListaOggettiDaEreditare.My_ColumnNamesToShowInTheVariableList(0, 0) = "FactoryName"
                TheFrmListaOggettiDaEreditare.My_ColumnNamesToShowInTheVariableList(0, 1) = CalibrationImporter.LocalizeFieldLabel("Channels", "FactoryName")
            Else
                TheFrmListaOggettiDaEreditare.My_ColumnNamesToShowInTheVariableList = New String(1, 1) {}
                TheFrmListaOggettiDaEreditare.My_ColumnNamesToShowInTheVariableList(0, 0) = "TabAdr"
                TheFrmListaOggettiDaEreditare.My_ColumnNamesToShowInTheVariableList(0, 1) = CalibrationImporter.LocalizeFieldLabel("Channels", "TabAdr")
                TheFrmListaOggettiDaEreditare.My_ColumnNamesToShowInTheVariableList(1, 0) = "FactoryName"
                TheFrmListaOggettiDaEreditare.My_ColumnNamesToShowInTheVariableList(1, 1) = CalibrationImporter.LocalizeFieldLabel("Channels", "FactoryName")
            End If
            ' The remembered source name is passed in, and it is replaced only when the dialog
            ' returns a non-empty name.
            TheFrmListaOggettiDaEreditare.My_SourceName = ControlRegistry.InheritSourceNames(0)
            TheFrmListaOggettiDaEreditare.CaricaValoriEreditari()
            ' The shared dialog-active flag is saved, held true while the modal dialog is open,
            ' and then restored to its earlier value.
            Dim DialogIsActive As Boolean = Generico.SharedVars.extern_DialogIsActive
            Generico.SharedVars.extern_DialogIsActive = True
            TheFrmListaOggettiDaEreditare.ShowDialog(Generico.SharedVars.CurrentForm)
            Generico.SharedVars.extern_DialogIsActive = DialogIsActive
            If Not TheFrmListaOggettiDaEreditare.My_SourceName = "" Then
                'Se è stato cliccato ok
                ControlRegistry.InheritSourceNames(0) = TheFrmListaOggettiDaEreditare.My_SourceName
            End If

            ' When this is true the copy is skipped: either no record was picked, or in ELF mode
            ' the source lookup did not end with exactly one row.
            Dim SuMoreRowsAreSelected As Boolean = False
            If Not TheFrmListaOggettiDaEreditare.My_Record Is Nothing Then
                CalibrationImporter.SincronizzaElencoCampiDefaultTabella(TheFrmListaOggettiDaEreditare.My_FieldList, "Channels")
                If ActiveDevice.CurrentDevice.ElfOriented Then
                    ' Single quotes in the name are doubled for the filter syntax, so A'B becomes
                    ' 'A''B'.
                    Dim filtro As String = "(" & "FactoryName" & " = '" & CStr(TheFrmListaOggettiDaEreditare.My_Record(0).Item("FactoryName")).Replace("'", "''") & "') AND (" & "Validated" & "=true)"
                    VariableDataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Select(filtro)
                    ' The row count is checked only after RiduciRigheInBaseACase2 has run on the
                    ' lookup result.
                    RiduciRigheInBaseACase2(VariableDataRow, "FactoryName", CStr(TheFrmListaOggettiDaEreditare.My_Record(0).Item("FactoryName")), True, ActiveDevice.CurrentDevice.ElfOriented)
                    If VariableDataRow.Length <> 1 Then
                        SuMoreRowsAreSelected = True
                    End If
                Else
                    ' Outside ELF mode the source row is found by its TabAdr value.
                    Dim filtro As String = "TabAdr" & "=" & CStr(TheFrmListaOggettiDaEreditare.My_Record(0).Item("Tabadr"))
                    VariableDataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Select(filtro)
                End If
            Else
                SuMoreRowsAreSelected = True
            End If
            If Not SuMoreRowsAreSelected Then
                Dim RowChanged As Boolean
                For Each kvp As KeyValuePair(Of Integer, DataRow) In myTabAndWidth
                    Dim myKey As Integer = kvp.Key
                    Dim myWidth As DataRow = kvp.Value
                    For Each dataColumn1 As DataColumn In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Columns
                        ' Any column whose name contains "TabAdr" is skipped, because InStr
                        ' returns 0 only when the text is absent; so a target keeps its own
                        ' address.
                        If InStr(dataColumn1.ColumnName, "TabAdr") = 0 Then
                            Dim FlagEreditano As Boolean = False
                            For Each dataRow1 As DataRow In TheFrmListaOggettiDaEreditare.My_FieldList.Rows
                                If CStr(dataRow1.Item("Name")) = dataColumn1.ColumnName Then
                                    FlagEreditano = True
                                    Exit For
                                End If
                            Next
                            ' A value is copied only when the field is still in the dialog's field
                            ' list and the Channels settings mark it inheritable.
                            If FlagEreditano And CalibrationImporter.GetFieldInheritable("Channels", dataColumn1.ColumnName) Then
                                myWidth.Item(dataColumn1) = VariableDataRow(0).Item(dataColumn1)
                            End If
                        End If
                    Next
                    ' After the copy, each target row's limits and field contents are re-checked,
                    ' and the logger byte count is checked next, with RowChanged passed along
                    ' these calls.
                    ActiveDevice.CurrentDevice.RicalcolaMinEMaxInRigaCanale(True, myWidth, ActiveDevice.CurrentDevice.DeviceDataSet, False)
                    ActiveDevice.CurrentDevice.RiesaminaContenutoCampiChannelsPerUnaRiga(ActiveDevice.CurrentDevice.ElfOriented, True, myWidth, RowChanged)
                    ActiveDevice.CurrentDevice.ControlloLoggerNBytes(myWidth, RowChanged)
                Next
                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                ' The filling flag is raised around DoNothing and then restored to its previous
                ' value.
                Dim EB As Boolean = CalibrationImporter.ExchangeFillingControlsFlag(True)
                CalibrationImporter.DoNothing()
                CalibrationImporter.ExchangeFillingControlsFlag(EB)
            End If
            ' The dialog is disposed whether or not anything was copied, before the change flag
            ' and display are refreshed and the updating flag is cleared.
            TheFrmListaOggettiDaEreditare.Dispose()
            CalibrationImporter.UpdateChangeFlagAndRefresh()
            ControlRegistry.EditorFlagUpdatingRows = False
        End With

    End Sub
#End Region

End Class
End Namespace
