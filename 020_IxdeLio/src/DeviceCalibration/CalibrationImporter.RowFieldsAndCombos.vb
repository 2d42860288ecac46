' Keeps the calibration editor's bound grids, combo boxes and navigators in step with the device
' DataSet, and imports descriptor files or exports them to CSV. UpdateRowFieldIfChanged writes one
' field only when its value really differs, saving and restoring the matching grid's state around
' the write and raising the device change flag unless told not to. ImportDescriptor runs its
' import and then a fixed refresh sequence: reset flags, rebuild navigators and lists, select the
' last type, clear the active descriptor, then call SyncNavigatorItemsWithPrefixes,
' SyncNavigatorItems and RefreshCurrentNavigatorRows in that order. The combo helpers treat the
' first space-separated token of an item's text as its number.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Forms
Imports IxdeLio
Imports DeviceContext.ActiveDevice
Imports DeviceEditorControlRegistry

Namespace DeviceCalibration
#Region "IxdeLioMainSaveDataFunctionsModule390"
Partial Module CalibrationImporter
#Region "IxdeLioMainSaveDataFunctionsModule391"
    ''' <summary>
    ''' Returns True only when the field was actually written. Each early exit returns False, and a
    ''' locked field is compared but never written. With keepChangeFlag the value is written
    ''' silently: neither LogicallyDeclaredChangeFlag nor UpdateChangeFlagAndRefresh is touched.
    ''' </summary>
    Public Function UpdateRowFieldIfChanged(ByVal row As DataRow, ByVal columnName As String, ByVal newValue As String, Optional ByVal isLocked As Boolean = False, Optional ByVal keepChangeFlag As Boolean = False) As Boolean

        Dim changed As Boolean = False
        Dim lastValue As String = ""

        ' Nothing is compared or written until the device database is open and checked.
        If CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Function


        ' While either editor flag is set, the call returns False before any grid state is saved,
        ' so there is no matching restore to perform.
        If ControlRegistry.EditorFlagFillingControls = True Then Exit Function
        If ControlRegistry.EditorFlagUpdatingRows = True Then Exit Function


        If columnName = "" Then Exit Function

        Dim Selettore_processor_delimiter2 As Object = Nothing

        ' Picks the grid container whose state is saved and restored around the write. Any table
        ' not listed leaves it Nothing, and Nothing is still handed to SaveGridState and
        ' RestoreGridState.
        Select Case row.Table.TableName

            Case "Channels"
                Selettore_processor_delimiter2 = ControlRegistry.GetChannels().CHANNELS_ALL
            Case "CalibrationValues"

                Selettore_processor_delimiter2 = ControlRegistry.GetValues().VALUES_ALL
            Case "CalibrationLimits"
                Selettore_processor_delimiter2 = ControlRegistry.GetLimits().LIMITS_ALL
            Case "CalibrationCurves"
                Selettore_processor_delimiter2 = ControlRegistry.GetCurvesMain().ARRAY_ALL
            Case "CalibrationSharedAxes"
                Selettore_processor_delimiter2 = ControlRegistry.GetSharedAxesMain().ARRAY_ALL
            Case "CalibrationMaps"
                Selettore_processor_delimiter2 = ControlRegistry.GetMapsMain().ARRAY_ALL
            Case "CalibrationCuboids"
                Selettore_processor_delimiter2 = ControlRegistry.GetCuboidsMain().ARRAY_ALL

        End Select

        ' Every path after this point reaches the Finitonovita label, so the save is always paired
        ' with RestoreGridState. That includes a missing column and a conversion error caught
        ' below.
        SaveGridState(Selettore_processor_delimiter2)

        lastValue = newValue


        ' An unknown column name is not an error: the field is left alone and the result is False.
        If row.Table.Columns.Contains(columnName) = False Then GoTo Finitonovita

        ' String columns are compared as text, and a DBNull cell always counts as different. Any
        ' other column type is compared numerically below.
        If row.Table.Columns(columnName).DataType.Name.Equals("String") Then


            If IsDBNull(row.Item(columnName)) OrElse CType(row.Item(columnName), String) <> newValue Then
                If isLocked = True Then
                    ' attributo non manipolabile => skip
                Else


                    row.Item(columnName) = newValue
                    If keepChangeFlag = False Then
                        CurrentDevice.LogicallyDeclaredChangeFlag = True
                        UpdateChangeFlagAndRefresh()
                    End If
                    changed = True
                End If
            Else
                'just skip (it is the same)
            End If
        Else


            Try

                ' Val reads only the leading number, so "3.50" equals a stored 3.5 and nothing is
                ' written, while "abc" compares as 0. A DBNull cell makes the Double conversion
                ' throw; the error is logged and the field stays unchanged.
                If CType(row.Item(columnName), Double) <> Val(newValue) Then
                    If isLocked = True Then
                        ' attributo non manipolabile => skip
                    Else


                        ' The string is assigned as is, and the DataColumn converts it to the
                        ' column's type.
                        row.Item(columnName) = newValue
                        If keepChangeFlag = False Then
                            CurrentDevice.LogicallyDeclaredChangeFlag = True
                            UpdateChangeFlagAndRefresh()
                        End If
                        changed = True
                    End If
                Else
                    'just skip (it is the same)
                End If

            Catch ex As Exception
                GallaNor.CommonModuleAC.SuperDebugPrintError(ex.Message)
            End Try

        End If

Finitonovita:
        RestoreGridState(Selettore_processor_delimiter2)

        UpdateRowFieldIfChanged = changed

        Exit Function

    End Function

    ''' <summary>
    ''' Selects the item whose first space-separated token has the value number. For example, "12
    ''' Engine speed" matches 12. The loop does not stop at a hit, so the last matching item wins.
    ''' With no match the current selection is kept. Text without leading digits reads as 0 and
    ''' therefore matches number 0.
    ''' </summary>
    Public Sub SelectComboItemByNumber(ByVal combo As System.Windows.Forms.ComboBox, ByVal number As Integer)
        Dim index As Integer
        Dim partCount As Integer
        Dim lastIndex As Integer
        Dim VALSTR As String
        Dim VALTAB() As String

        lastIndex = combo.Items.Count - 1

        For index = 0 To lastIndex

            VALSTR = combo.Items.Item(index).ToString

            VALTAB = Split(VALSTR, " ")
            partCount = VALTAB.Length

            If partCount > 0 Then
                If Val(VALTAB(0)) = number Then
                    combo.SelectedIndex = index
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Inverse of SelectComboItemByNumber: returns the leading number of the selected item, so "7
    ''' Idle" gives 7. An item must be selected, because index -1 is out of range for Items.Item.
    ''' Fractional tokens are rounded by CInt, so "2.6 X" gives 3.
    ''' </summary>
    Public Sub GetComboItemNumber(ByVal combo As System.Windows.Forms.ComboBox, ByRef number As Integer)
        Dim VALSTR As String
        Dim VALTAB() As String


        VALSTR = combo.Items.Item(combo.SelectedIndex).ToString
        VALTAB = Split(VALSTR, " ")

        number = CInt(Val(VALTAB(0)))

    End Sub

    ''' <summary>
    ''' Returns True without a lookup when value equals emptyValue. Otherwise it returns True only
    ''' if filter matches at least one row of tableName. The value itself is not used in the lookup,
    ''' so the caller must build the filter from it. DataTable.Select with only a filter skips
    ''' deleted rows.
    ''' </summary>
    Public Function IsValueAvailable(ByVal tableName As String, ByVal filter As String, ByVal value As String, ByVal emptyValue As String) As Boolean
        Dim CURSORROWSARR() As DataRow

        ' questa e' una funzione che verica la validita' delle relazioni anagrafiche prima di inserire una riga su una tabella di
        ' dipendenza.


        'If stringa non valorizzata
        ' (OPPURE Se codice su tab. di dipendenza = ZERO ) 

        If value = emptyValue Then
            Return True
        End If

        CURSORROWSARR = CurrentDevice.DeviceDataSet.Tables(tableName).Select(filter)
        If CURSORROWSARR.Length > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' For curves, maps and cuboids, ApplyIncrementId runs on the Var editor only when that
    ''' navigator has a binding source, at least one row and a current item. Shared axes are not
    ''' included.
    ''' </summary>
    Public Sub RefreshCurrentNavigatorRows()


        If ControlRegistry.GetCurvesMain().MyNavigator.BindingSource IsNot Nothing Then
            If ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Count > 0 Then

                If ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                    ApplyIncrementId(ControlRegistry.GetCurvesVar())
                End If
            End If
        End If

        If ControlRegistry.GetMapsMain().MyNavigator.BindingSource IsNot Nothing Then
            If ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Count > 0 Then
                If ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                    ApplyIncrementId(ControlRegistry.GetMapsVar())
                End If
            End If
        End If

        If ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource IsNot Nothing Then
            If ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Count > 0 Then
                If ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                    ApplyIncrementId(ControlRegistry.GetCuboidsVar())
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Revalidates the current row of each navigator, passing each table's name prefix. Channels
    ''' and values use ValidateSelectedRow; the array editors use ConfigureBreakPointScalingRow.
    ''' </summary>
    Public Sub SyncNavigatorItemsWithPrefixes()

        If ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Count > 0 Then
            If ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Current IsNot Nothing Then
                ValidateSelectedRow("Channels", ControlRegistry.GetChannels().ChannelsNavigator, "Channel_")
            End If
        End If

        ' Virtual channels are handled only when the dataset contains that table.
        If CurrentDevice.DeviceDataSet.Tables.Contains("VirtualChannels") Then

            If ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator.BindingSource.Count > 0 Then
                If ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator.BindingSource.Current IsNot Nothing Then
                    ValidateSelectedRow("VirtualChannels", ControlRegistry.GetVirtualChannels().VirtualChannelsNavigator, "VirtualChannel_")
                End If
            End If
        End If

        If ControlRegistry.GetValues().Values_Navigator.BindingSource IsNot Nothing Then
            If ControlRegistry.GetValues().Values_Navigator.BindingSource.Count > 0 Then

                If ControlRegistry.GetValues().Values_Navigator.BindingSource.Current IsNot Nothing Then

                    ValidateSelectedRow("CalibrationValues", ControlRegistry.GetValues().Values_Navigator, "Var_")

                End If
            End If
        End If

        If ControlRegistry.GetCurvesMain().MyNavigator.BindingSource IsNot Nothing Then
            If ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Count > 0 Then

                If ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                    ' Curves configure their Var and Bp1 editors. Shared axes configure Bp1 only,
                    ' maps Var and Bp1 to Bp2, and cuboids Var and Bp1 to Bp3.
                    ConfigureBreakPointScalingRow(ControlRegistry.GetCurvesVar()) : ConfigureBreakPointScalingRow(ControlRegistry.GetCurvesBp1())
                End If
            End If
        End If

        If ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource IsNot Nothing Then
            If ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Count > 0 Then
                If ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                    ConfigureBreakPointScalingRow(ControlRegistry.GetSharedAxesBp1())
                End If
            End If
        End If

        If ControlRegistry.GetMapsMain().MyNavigator.BindingSource IsNot Nothing Then
            If ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Count > 0 Then

                If ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                    ConfigureBreakPointScalingRow(ControlRegistry.GetMapsVar()) : ConfigureBreakPointScalingRow(ControlRegistry.GetMapsBp1()) : ConfigureBreakPointScalingRow(ControlRegistry.GetMapsBp2())
                End If
            End If
        End If

        If ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource IsNot Nothing Then
            If ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Count > 0 Then
                If ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                    ConfigureBreakPointScalingRow(ControlRegistry.GetCuboidsVar()) : ConfigureBreakPointScalingRow(ControlRegistry.GetCuboidsBp1()) : ConfigureBreakPointScalingRow(ControlRegistry.GetCuboidsBp2()) : ConfigureBreakPointScalingRow(ControlRegistry.GetCuboidsBp3())
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Companion to SyncNavigatorItemsWithPrefixes with the same guards and the same set of editors
    ''' per array type. Here values call RecalculateSelectedRow and the array editors call
    ''' UpdateBreakpointFormulaState. Channels and virtual channels are not touched.
    ''' </summary>
    Public Sub SyncNavigatorItems()

        If ControlRegistry.GetValues().Values_Navigator.BindingSource IsNot Nothing Then
            If ControlRegistry.GetValues().Values_Navigator.BindingSource.Count > 0 Then

                If ControlRegistry.GetValues().Values_Navigator.BindingSource.Current IsNot Nothing Then
                    RecalculateSelectedRow("CalibrationValues", ControlRegistry.GetValues().Values_Navigator, "Var_")

                End If
            End If
        End If

        If ControlRegistry.GetCurvesMain().MyNavigator.BindingSource IsNot Nothing Then
            If ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Count > 0 Then

                If ControlRegistry.GetCurvesMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                    UpdateBreakpointFormulaState(ControlRegistry.GetCurvesVar()) : UpdateBreakpointFormulaState(ControlRegistry.GetCurvesBp1())
                End If

            End If
        End If

        If ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource IsNot Nothing Then
            If ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Count > 0 Then

                If ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                    UpdateBreakpointFormulaState(ControlRegistry.GetSharedAxesBp1())
                End If

            End If
        End If

        If ControlRegistry.GetMapsMain().MyNavigator.BindingSource IsNot Nothing Then
            If ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Count > 0 Then

                If ControlRegistry.GetMapsMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                    UpdateBreakpointFormulaState(ControlRegistry.GetMapsVar()) : UpdateBreakpointFormulaState(ControlRegistry.GetMapsBp1()) : UpdateBreakpointFormulaState(ControlRegistry.GetMapsBp2())
                End If

            End If
        End If

        If ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource IsNot Nothing Then
            If ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Count > 0 Then

                If ControlRegistry.GetCuboidsMain().MyNavigator.BindingSource.Current IsNot Nothing Then
                    UpdateBreakpointFormulaState(ControlRegistry.GetCuboidsVar()) : UpdateBreakpointFormulaState(ControlRegistry.GetCuboidsBp1()) : UpdateBreakpointFormulaState(ControlRegistry.GetCuboidsBp2()) : UpdateBreakpointFormulaState(ControlRegistry.GetCuboidsBp3())
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Substring search over the Formula column with a case-sensitive Contains. For example, "X1"
    ''' matches both "X1*2" and "AX10". An empty text returns True as soon as any non-deleted row
    ''' exists.
    ''' </summary>
    Public Function FormulaExists(ByVal text As String) As Boolean
        Dim index As Integer
        Dim formulaRow As DataRow

        For index = 0 To CurrentDevice.DeviceDataSet.Tables("CalibrationFormulas").Rows.Count - 1

            formulaRow = CurrentDevice.DeviceDataSet.Tables("CalibrationFormulas").Rows(index)

            ' Deleted rows are skipped, because reading the fields of a deleted DataRow throws.
            If formulaRow.RowState = DataRowState.Deleted Then Continue For

            ' stringa della fomula
            If LandaVik.StringModule.StringaNonNull(formulaRow, "Formula").Contains(text) Then
                Return True
            End If
        Next

        Return False
    End Function


    ''' <summary>
    ''' Asks for the CSV target first and then the descriptor source. The file is read, split into
    ''' lines and parsed by ECTDescriptor, then exported with ExportToCSV. Cancelling either dialog
    ''' leaves without doing anything.
    ''' </summary>
    Public Sub ExportDescriptorToCsv()


        Dim csvPath As String = ""
        Dim Categoria As LandaVik.LorneNex.SoftwareCategory
        Dim csvFilter As String
        Dim sourceFiles() As String
        Dim extension As String
        Dim openFilter As String
        Dim descriptorText As String
        Dim typeRow As DataRow

        ' The category comes from the row at the types navigator's current position, so a type row
        ' must be selected. Without a Category column, DES is assumed.
        If CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("Category") Then
            typeRow = CType(ControlRegistry.GetTypes().TypesNavigator.BindingSource.List(ControlRegistry.GetTypes().TypesNavigator.BindingSource.Position), DataRowView).Row
            Categoria = CType(typeRow.Item("Category"), LandaVik.LorneNex.SoftwareCategory)
        Else
            Categoria = LandaVik.LorneNex.SoftwareCategory.DES
        End If

        csvFilter = "File "
        csvFilter &= LandaVik.LorneNex.filtroCSV


        ' Repeats the save dialog until the target is new or overwriting is confirmed. Yes
        ' proceeds, Cancel aborts, and No asks for another name.
        Do

            If Not GallaNor.DialogModule.SalvaFile(Generico.SharedVars.CurrentForm, csvPath, ECTDbClassLibrary.IxdeLioSharedFunctionsModule.Determina_titolo_filedialog(Generico.SharedVars, "SAVE_MIXEDDES_TITLE", "STANDARD_SAVE"), "", "CSV", csvFilter, "", False) Then
                Exit Sub
            End If

            If System.IO.File.Exists(csvPath) Then
                Select Case ECTDbClassLibrary.CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNoCancel, 25, New String() {"" & vbCrLf & csvPath})
                    Case MsgBoxResult.Yes
                        Exit Do
                    Case MsgBoxResult.Cancel
                        Exit Sub
                End Select
            Else
                Exit Do
            End If
        Loop

        ReDim sourceFiles(0)

        extension = ""

        Select Case Categoria

            Case LandaVik.LorneNex.SoftwareCategory.DES
                extension = ".DES".Replace(".", "")
            Case LandaVik.LorneNex.SoftwareCategory.LDS
                extension = ".LDS".Replace(".", "")
            Case LandaVik.LorneNex.SoftwareCategory.CDS
                extension = ".CDS".Replace(".", "")
            Case Else
                extension = ".DES".Replace(".", "")
        End Select

        ' The category limits the open dialog to one extension. For example, LDS gives "File
        ' (*.LDS)|*.LDS".
        openFilter = "File (*." & extension & ")|*." & extension


        If Not GallaNor.DialogModule.ApriFile(Generico.SharedVars.CurrentForm, sourceFiles, ECTDbClassLibrary.IxdeLioSharedFunctionsModule.Determina_titolo_filedialog(Generico.SharedVars, "OPEN_AUXDES_TITLE", "STANDARD_OPEN"), "", extension, "", openFilter, False) Then
            Exit Sub
        End If

        descriptorText = My.Computer.FileSystem.ReadAllText(sourceFiles(0))

        ' Any file containing the section tag, in any letter case, is rejected with a warning
        ' before parsing.
        If descriptorText.ToUpper.Contains("[DESCRIPTOR]") = True Then
            MsgBox("Descriptor is too complex.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "!")
            Exit Sub
        End If

        ' Line endings are tried in the order CRLF, then LF, then CR. A fallback is taken only
        ' when the previous split left a single element, so a true one-line file stays one line.
        Dim lines() As String = Split(descriptorText, vbCrLf)
        If lines.Length = 1 Then
            lines = Split(descriptorText, vbLf)
            If lines.Length = 1 Then
                lines = Split(descriptorText, vbCr)
            End If
        End If

        Using DIS As New ECTDbClassLibrary.ECTDescriptor(Generico.SharedVars, CurrentDevice)

            ' When parsing fails, no message is shown and no CSV is written. The Using block
            ' disposes the descriptor on every path.
            If DIS.Leggi_descrittore_DA_FILE(lines) Then


                ' success
                DeviceEditorHost.EditorStartup.CurrentDescriptor.Enabled = False

                If (DIS.ExportToCSV(csvPath)) Then
                    ' success
                    MsgBox("Descriptor exported successfully.", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, ".")
                Else
                    ' insuccess
                    MsgBox("Error during export.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "!")
                End If
                DeviceEditorHost.EditorStartup.CurrentDescriptor.Enabled = True
            End If
        End Using
    End Sub

    ''' <summary>
    ''' fromFile chooses between importing a DES, LDS or CDS descriptor file and the
    ''' calibration-type import. Either way, a cancelled or failed step exits before the shared
    ''' refresh sequence runs.
    ''' </summary>
    Public Sub ImportDescriptor(ByVal fromFile As Boolean)
        Dim elfValid As Boolean = False
        Dim fileNames() As String
        Dim previousFlag As Boolean

        ' For ELF-oriented devices, the active ELF must validate first; otherwise nothing is
        ' imported.
        If CurrentDevice.ElfOriented Then

            ElfSymbolValidation.ElfValidationWorkflow.ValidateActiveElf(False, "", elfValid)
            If elfValid = False Then
                Exit Sub
            End If

        End If

        ReDim fileNames(0)
        If fromFile Then

            If Not GallaNor.DialogModule.ApriFile(Generico.SharedVars.CurrentForm, fileNames, ECTDbClassLibrary.IxdeLioSharedFunctionsModule.Determina_titolo_filedialog(Generico.SharedVars, "OPEN_DES_TITLE", "STANDARD_OPEN"), "", ".DES".Replace(".", ""), "", "Main descriptor (*.DES)|*.DES" & "| Learn descriptor (*.LDS)|*.LDS" & "| Setup descriptor (*.CDS)|*.CDS", False) Then
                Exit Sub
            End If

            Using D = New ECTDbClassLibrary.ECTDescriptor(Generico.SharedVars, CurrentDevice)
                D.ImportaDescrittore(CurrentDevice, Generico.elfo, fileNames(0), True)
                ' Scalings are rebound only outside slave mode.
                If Generico.SharedVars.SlaveMode = False Then
                    BindScalings()
                End If
            End Using

            If CurrentDevice.ElfOriented Then
                DeviceEditor.Validation.CalibrationValidationUi.UpdateValidationTabIcons()
            End If

            UpdateChangeFlagAndRefresh()


        Else

            If Not CalibrationTypeEditor.CalibrationTypeTools.SelectAndImportCalibrationType() Then
                Exit Sub
            End If
        End If

        ResetInitFlags()
        RefreshAllNavigators()
        LoadTypeListsAndGroups()
        EnableAutomaticValidation()

        ' DoNothing runs with the filling flag forced on. The value returned by
        ' ExchangeFillingControlsFlag is then passed back so the flag is restored.
        previousFlag = ExchangeFillingControlsFlag(True)
        DoNothing()
        ExchangeFillingControlsFlag(previousFlag)

        CurrentDevice.LogicallyDeclaredChangeFlag = True
        UpdateChangeFlagAndRefresh()

        ' Moves the types navigator to the last type row. On an empty list this evaluates to -1.
        ControlRegistry.GetTypes().TypesNavigator.BindingSource.Position = ControlRegistry.GetTypes().TypesNavigator.BindingSource.Count - 1

        ' The active descriptor name and category are cleared before the descriptor info is
        ' refreshed, as SetTypesPosition also does.
        CurrentDevice.NomeDesAttivo = ""
        CurrentDevice.CategoriaDesAttivo = CType(0, LandaVik.LorneNex.SoftwareCategory)

        RefreshActiveDescriptorInfo()

        ' AGGIORNAMENTO DI TUTTI I NAVIGATORI
        SyncNavigatorItemsWithPrefixes()

        SyncNavigatorItems()

        RefreshCurrentNavigatorRows()

    End Sub


    ''' <summary>
    ''' Current position of the types navigator, which SetTypesPosition can later put back.
    ''' </summary>
    Public Function GetTypesPosition() As Integer

        GetTypesPosition = ControlRegistry.GetTypes().TypesNavigator.BindingSource.Position

    End Function


    ''' <summary>
    ''' Besides moving the navigator, this clears the active descriptor name and category and
    ''' refreshes the descriptor info.
    ''' </summary>
    Public Sub SetTypesPosition(ByVal position As Integer)

        ControlRegistry.GetTypes().TypesNavigator.BindingSource.Position = position

        CurrentDevice.NomeDesAttivo = ""
        CurrentDevice.CategoriaDesAttivo = CType(0, LandaVik.LorneNex.SoftwareCategory)
        RefreshActiveDescriptorInfo()


    End Sub


    ''' <summary>
    ''' The combo binds directly to the table's DefaultView, so any sort or filter applied to that
    ''' shared view also shows in the combo. The BindingSource only carries the view across. Display
    ''' text comes from the column named by the current language selection, and values from "ID".
    ''' The combo is disabled while it is rebound.
    ''' </summary>
    Public Sub BindComboToTable(ByVal table As DataTable, ByVal combo As ComboBox)


        Dim source As New BindingSource
        Dim view As DataView = table.DefaultView
        source.DataSource = view

        combo.Enabled = False
        combo.DataSource = source.DataSource
        combo.DisplayMember = Generico.SharedVars.Extern_LinguaSel
        combo.ValueMember = "ID"
        combo.Enabled = True

        combo.Refresh()

    End Sub

#End Region

End Module
#End Region
End Namespace
