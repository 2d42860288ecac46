' Fills the calibration-type editor from the type row selected in its binding source, and shows
' and colors its controls. SalvataggioDescrittore clears the active descriptor name and category,
' hides the curve, shared-axis, map and cuboid panels, and copies the row's fields into the type
' controls. It then colors those controls through ApplyTypeValidationColors, stores the row's ID
' and category, and refreshes the dependent grids. HasValidCurrentTypeRow reads the same
' binding-source position to decide whether a usable type row is selected. ReloadCalibrationLimits
' and RefreshCalibrationValues hide their grid, save its state, reload the table through
' ValidateActiveElf, then restore the state and show the grid again. The two remaining helpers
' clear control data bindings and set up item 20 of a breakpoint bar.
Imports System.Runtime.InteropServices
Imports GallaNor.CommonModuleAC
Imports LandaVik.LorneNex
Imports LandaVik.StringModule
Imports System.IO
Imports ECTDbClassLibrary


Namespace DeviceCalibration
Partial Module CalibrationImporter


    ''' <summary>
    ''' Runs only when the device database file is open and checked. The active descriptor is
    ''' cleared and the detail panels are hidden before anything is read, so an early exit leaves
    ''' them cleared and hidden.
    ''' </summary>
    Public Sub SalvataggioDescrittore()
        ''' <summary>
        ''' nella Guid successiva, viene controllata la presenza del file .device ed inizializzato il descrittore del device connesso.
        ''' </summary>

        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then  ' caricato un file device valido? (check già fatto in precedenza)
            Exit Sub
        End If
        ' Clears the stored descriptor name and category (category becomes the enum value 0).
        ' Later code compares the selected row's ID against this name.
        DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo = ""
        DeviceContext.ActiveDevice.CurrentDevice.CategoriaDesAttivo = CType(0, SoftwareCategory)
        ' Hides the limits and values backgrounds and the four main panels before the selected row
        ' is examined.
        DeviceEditorHost.EditorStartup.CurrentDescriptor.Limits_Sfondo.Visible = False
        DeviceEditorHost.EditorStartup.CurrentDescriptor.Values_Sfondo.Visible = False

        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().Visible = False
        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().Visible = False
        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().Visible = False
        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().Visible = False
        UpdateGroupButtons()
        ' Set the selector fields
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagTypesBound = True Then
            ' With no type rows there is nothing to show, so the editor stays in the cleared state
            ' set above.
            If DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource.List.Count = 0 Then Exit Sub
            ' Position indexes into the List, so this is the row the navigator currently shows.
            Dim rowView = CType(DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource.List(DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource.Position), DataRowView)
            Dim row As DataRow = rowView.Row
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TYPE_MAXSIZE.Text = row("Size")
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TYPE_NOTES.Text = row("Notes")
            ' The extension column may be absent from the table, so the text box is only filled
            ' when the column exists. The selector columns below follow the same rule.
            If row.Table.Columns.Contains("CustomDescriptorCalibrationExtension") Then
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().TYPE_RELATEDEXTENSION.Text = row("CustomDescriptorCalibrationExtension")
            End If
            ' For category 4, columns 1 and 2 of the layout get widths 3 and 250, which shows the
            ' extension field. Any other category sets both widths to 0, which collapses them.
            If CInt(row("Category")) = 4 Then
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().LayoutCategoriaEstensione.ColumnStyles(1).Width = 3
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().LayoutCategoriaEstensione.ColumnStyles(2).Width = 250
            Else
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().LayoutCategoriaEstensione.ColumnStyles(1).Width = 0
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().LayoutCategoriaEstensione.ColumnStyles(2).Width = 0
            End If
            If row.Table.Columns.Contains("SelectorVariableOffset") = True Then
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorAddress.Text = row("SelectorVariableOffset")
            End If
            If row.Table.Columns.Contains("SelectorVariableSize") Then
                Try
                    ' Maps the selector size in bytes to a list index: 1 gives 0, 2 gives 1, 4
                    ' gives 2, and any other value gives -1, which clears the selection. For
                    ' example, a stored size of 2 selects the second entry.
                    Select Case CInt(row("SelectorVariableSize"))
                        Case 1
                            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorSize.SelectedIndex = 0
                        Case 2
                            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorSize.SelectedIndex = 1
                        Case 4
                            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorSize.SelectedIndex = 2
                        Case Else
                            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorSize.SelectedIndex = -1
                    End Select
                Catch sError As Exception
                    ' A value that CInt cannot convert ends up here. The message is logged and the
                    ' selection is left as it was.
                    SuperDebugPrintError(sError.Message)
                End Try
            End If
            If row.Table.Columns.Contains("SelectorVariableValue") Then
                Try
                    ' Same pattern: a value that cannot be converted is logged and the previous
                    ' value stays in the control.
                    DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorValue.Value = CInt(row("SelectorVariableValue"))
                Catch sError As Exception
                    SuperDebugPrintError(sError.Message)
                End Try
            End If

            ' Colors are applied after every field has been filled, so they reflect the row that
            ' was just loaded.
            ApplyTypeValidationColors(row)
            ' The ID and category are stored before RefreshGroupGrids and InitializeDeviceEditor
            ' run, so both calls see the new selection.
            If DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo <> CStr(row("ID")) Then
                DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo = row("ID")
                DeviceContext.ActiveDevice.CurrentDevice.CategoriaDesAttivo = row("Category")

                RefreshGroupGrids()
                InitializeDeviceEditor()
            End If
            ' Updates the validation view's details and its descriptors grid for the selected
            ' type.
            DeviceEditor.Validation.CalibrationValidationUi.UpdateSelectedTypeDetails()
            DeviceEditor.Validation.CalibrationValidationUi.RefreshDescriptorsGrid()
        End If

    End Sub

    ''' <summary>
    ''' Colors and shows the type editor controls according to the row's address, its size and the
    ''' transaction-mode flag. It also decides whether the selector controls are visible.
    ''' </summary>
    Public Sub ApplyTypeValidationColors(ByVal e As DataRow)
        ''' <summary>
        ''' qui si gestsce le caratteristiche generali del tipo variabile: descriozioni, indirizzo e dimensione,
        ''' descrittore.
        ''' </summary>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        If Not ValidEsa0x(e("Address")) Then
            ' An address that ValidEsa0x rejects turns the address and variable-name fields red in
            ' transaction mode and RosyBrown otherwise.
            If DeviceEditorControlRegistry.ControlRegistry.EnableTransactionMode = True Then
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().TYPE_ADDRESS.BackColor = Color.Red
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().TYPE_VARIABLENAME.BackColor = Color.Red
            Else
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().TYPE_ADDRESS.BackColor =
                    Color.RosyBrown
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().TYPE_VARIABLENAME.BackColor =
                    Color.RosyBrown
            End If
        Else
            ' A valid address resets the address field to the Control color and the name field to
            ' the form's stored name background.
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TYPE_ADDRESS.BackColor =
                System.Drawing.SystemColors.Control
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TYPE_VARIABLENAME.BackColor =
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().BackGroundColorFor_TYPE_VARIABLE_NAME
        End If
        ' Reads the size as a string and passes it to the tolerant parser. Only a parsed result of
        ' 0 gets the error color.
        Dim sizeString As String = e("Size")
        Dim valueIsCorrect As Boolean
        ' The parser returns the numeric size, and a result of 0 is treated as an invalid size.
        ' The error color follows the same red or RosyBrown rule as the address.
        If ValTollerante_BinEsaDecSeparatori(sizeString, valueIsCorrect) = 0 Then
            If DeviceEditorControlRegistry.ControlRegistry.EnableTransactionMode = True Then
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().TYPE_MAXSIZE.BackColor =
                    Color.Red
            Else
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().TYPE_MAXSIZE.BackColor =
                    Color.RosyBrown
            End If
        Else
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TYPE_MAXSIZE.BackColor =
                System.Drawing.SystemColors.Window
        End If
        ' In transaction mode the notes, selector and extension fields get the Window color;
        ' otherwise they get the Control color.
        If DeviceEditorControlRegistry.ControlRegistry.EnableTransactionMode = True Then
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TYPE_NOTES.BackColor =
                System.Drawing.SystemColors.Window
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorAddress.BackColor =
                System.Drawing.SystemColors.Window
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorSize.BackColor =
                System.Drawing.SystemColors.Window
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorValue.BackColor =
              System.Drawing.SystemColors.Window
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TYPE_RELATEDEXTENSION.BackColor =
              System.Drawing.SystemColors.Window
        Else
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TYPE_NOTES.BackColor =
                System.Drawing.SystemColors.Control
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorAddress.BackColor =
                System.Drawing.SystemColors.Control
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorSize.BackColor =
                System.Drawing.SystemColors.Control
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorValue.BackColor =
                System.Drawing.SystemColors.Control
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TYPE_RELATEDEXTENSION.BackColor =
             System.Drawing.SystemColors.Control
        End If
        ' Runs the form's own checks for selector offset, size and value, then refreshes its
        ' tooltip. These calls come after the base colors above have been set.
        DeviceEditorControlRegistry.ControlRegistry.GetTypes().SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaOffset()
        DeviceEditorControlRegistry.ControlRegistry.GetTypes().SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaDimensione()
        DeviceEditorControlRegistry.ControlRegistry.GetTypes().SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaValore()
        DeviceEditorControlRegistry.ControlRegistry.GetTypes().AggiornaTooltip()

        ' activate selectors here
        If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
            ' The selector controls and row 5 of the layout (height 24) are shown only when two
            ' things hold: the CalibrationTypes table has the SelectorVariableOffset column, and
            ' the row's category equals Firmware_UserApplication. Otherwise the controls are
            ' hidden and row 5 collapses to height 0.
            Dim type As Integer = Convert.ToInt32(e("Category"))
            If type = CInt(SoftwareCategory.Firmware_UserApplication) Then
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().LabelDescSelector.Visible = True
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().LabelSelectorAddress.Visible = True
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().LabelSelectorSize.Visible = True
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().LabelSelectorValue.Visible = True
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorAddress.Visible =
                  True
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorSize.Visible = True
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorValue.Visible = True
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().selectordata.Visible = True
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesVarsLayout.RowStyles(5).Height =
                  24
            Else
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().LabelDescSelector.Visible = False
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().LabelSelectorAddress.Visible = False
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().LabelSelectorSize.Visible = False
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().LabelSelectorValue.Visible = False
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorAddress.Visible =
                  False
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorSize.Visible = False
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorValue.Visible = False
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().selectordata.Visible = False
                DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesVarsLayout.RowStyles(5).
                    Height = 0
            End If
        Else
            ' no selector in this version
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().LabelDescSelector.Visible = False
            ' When the table lacks the selector offset column, the selector controls are always
            ' hidden and row 5 is always collapsed, whatever the category.
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().LabelSelectorAddress.Visible = False
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().LabelSelectorSize.Visible = False
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().LabelSelectorValue.Visible = False
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorAddress.Visible =
              False
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorSize.Visible = False
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TextSelectorValue.Visible = False
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().selectordata.Visible = False
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesVarsLayout.RowStyles(5).
                Height = 0
        End If

    End Sub

    ''' <summary>
    ''' Returns False in three cases: the types grid is not bound, it has no rows, or the device is
    ''' ELF-oriented and the selected row's address is an empty string. Every other case returns
    ''' True.
    ''' </summary>
    Public Function HasValidCurrentTypeRow() As Boolean
        ''' <summary>
        ''' restituisce true se esiste un tipo attivo o la funzionalità è attivata.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        If Not DeviceEditorControlRegistry.ControlRegistry.EditorFlagTypesBound = True Then Return False
        ' The same empty-list guard that SalvataggioDescrittore uses, checked before the list is
        ' indexed by Position.
        If DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource.List.Count = 0 Then Return False
        Dim rowView = CType(DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource.List(DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource.Position), DataRowView)
        Dim row As DataRow = rowView.Row

        ' The address is checked only for ELF-oriented devices. For any other device, a row with
        ' an empty address still counts as valid.
        If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
            If CStr(row("Address")) = "" Then Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Reloads the CalibrationLimits table into the limits control. The grid's state is pushed
    ''' before the reload and popped after it, and the control is hidden in between.
    ''' </summary>
    Public Sub ReloadCalibrationLimits()
        ' Set the Limits Control.

        ' Remove limits table events
        PushGridState(DeviceEditorControlRegistry.ControlRegistry.GetLimits().LIMITS_ALL)
        ' The control stays hidden while the table is reloaded, and is shown again only after the
        ' grid state has been reapplied.
        DeviceEditorControlRegistry.ControlRegistry.GetLimits().Visible = False
        ' Opening of table "CalibrationLimits" 
        Dim EstatteUtileVuota As Boolean = False
        ' Reloads the named table through ValidateActiveElf. The local flag starts as False and is
        ' passed to the call.
        ElfSymbolValidation.ElfValidationWorkflow.ValidateActiveElf(False, "CalibrationLimits", EstatteUtileVuota)
        ' Pairs with PushGridState above, so every push is matched by a pop.
        ApplyAndPopGridState(DeviceEditorControlRegistry.ControlRegistry.GetLimits().LIMITS_ALL)
        DeviceEditorControlRegistry.ControlRegistry.GetLimits().Visible = True

        ' The current record is loaded only when the table has rows.
        If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationLimits").Rows.Count > 0 Then
            DeviceEditorControlRegistry.ControlRegistry.GetLimits().CambiaRecordSecco()
        End If
    End Sub

    ''' <summary>
    ''' Reloads CalibrationValues the same way as the limits, but uses SaveSuperGridState and
    ''' RestoreSuperGridState as its pair of state calls. It also moves the navigator to the last
    ''' record.
    ''' </summary>
    Public Sub RefreshCalibrationValues()
        ' Set the Values Control. !!

        ' Remove events
        SaveSuperGridState(DeviceEditorControlRegistry.ControlRegistry.GetValues().VALUES_ALL)
        ' Hidden during the reload, like the limits control.
        DeviceEditorControlRegistry.ControlRegistry.GetValues().Visible = False
        Dim EstatteVuota As Boolean = False

        ' Table opening "CalibrationValues" 
        ElfSymbolValidation.ElfValidationWorkflow.ValidateActiveElf(False, "CalibrationValues", EstatteVuota)
        ' In case of a Not Empty table moves on the last record. 
        If DeviceEditorControlRegistry.ControlRegistry.GetValues().Values_Navigator.BindingSource.List.Count > 0 Then
            ' Selects the last entry. For example, with 5 rows the position becomes 4.
            DeviceEditorControlRegistry.ControlRegistry.GetValues().Values_Navigator.BindingSource.Position = DeviceEditorControlRegistry.ControlRegistry.GetValues().Values_Navigator.BindingSource.List.Count - 1
            ' Loads the last record before the grid state is restored.
            DeviceEditorControlRegistry.ControlRegistry.GetValues().LoadDataOfCurrentCalibrationValueRecord()
        End If

        ' index of Records in table "CalibrationValues", so now Values Control is complete.
        RestoreSuperGridState(DeviceEditorControlRegistry.ControlRegistry.GetValues().VALUES_ALL)
        ' After the grid is shown again, the current record is loaded a second time when the table
        ' has rows. The value-view buttons are enabled after that.
        DeviceEditorControlRegistry.ControlRegistry.GetValues().Visible = True
        If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Rows.Count > 0 Then
            DeviceEditorControlRegistry.ControlRegistry.GetValues().LoadDataOfCurrentCalibrationValueRecord()
        End If
        ' Now enables the View Values buttons  
        EnableValuesViewButtons()
    End Sub

    ''' <summary>
    ''' Clears the data bindings of every control that IxdeLio.ControlsCollection returns for the
    ''' given control.
    ''' </summary>
    Public Sub ClearControlDataBindings(ByVal e As Control)
        Dim x As Control
        For Each x In New IxdeLio.ControlsCollection(e).Controls
            x.DataBindings.Clear()
        Next
    End Sub

    ''' <summary>
    ''' Sets up item 20 of the breakpoint bar in one of three ways. For a shared axis, it gets a
    ''' disabled editor showing the shared row's formula or scaling. For no axes with a non-zero
    ''' section, it gets a disabled empty editor. Otherwise it gets an enabled editor showing the
    ''' item's own formula or scaling.
    ''' </summary>
    Public Sub ConfigureBreakPointScalingRow(ByVal e As IxdeLio.BpControl)
        Try
            ' In the shared-axis branch both edit buttons are disabled. Because GetBpAsseCondiviso
            ' is True here, the last argument of each later ChangeItem call is False.
            If e.GetBpAsseCondiviso = True Then
                Dim grid As New ValnoTix.EditSelectScalingAndFormulaRowControl
                e.BpBar.ChangeItem(20, grid)
                grid.EditScalingOrFormula.Enabled = False
                grid.SelectScaling.Enabled = False
                e.BpBar.ChangeItem(20, grid)

                ' Only when there is exactly one shared row is its ID shown and validated. The
                ' formula ID takes priority, and the scaling ID is used when the formula ID is
                ' empty.
                If e.righessecondiviso.Length = 1 Then
                    Dim formulaId As String = e.righessecondiviso(0)("BreakPoint1_FormulaID")
                    If formulaId = "" Then
                        e.BpBar.ChangeItem(20, , CStr(e.righessecondiviso(0)("BreakPoint1_ScalingID")),,
                                           Not e.GetBpAsseCondiviso)
                        e.VerificaCorrettezzaScalings(e.righessecondiviso(0)("BreakPoint1_ScalingID"))
                    Else
                        e.BpBar.ChangeItem(20, , CStr(e.righessecondiviso(0)("BreakPoint1_FormulaID")),,
                                           Not e.GetBpAsseCondiviso)
                        e.VerificaCorrettezzaFormulas(e.righessecondiviso(0)("BreakPoint1_FormulaID"))
                    End If
                Else
                    ' With zero or several shared rows, the item shows an empty ID and its error
                    ' flag is cleared.
                    e.BpBar.ChangeItem(20, , "",, Not e.GetBpAsseCondiviso)
                    e.BpBar.SetItemIsInError(20, False)
                End If
            Else
                ' This uses And, not AndAlso, so GetSection is called even when GetBpSenzaAssi is
                ' False.
                If e.GetBpSenzaAssi And CInt(e.GetSection()) <> 0 Then
                    Dim grid As New ValnoTix.EditSelectScalingAndFormulaRowControl
                    e.BpBar.ChangeItem(20, grid)
                    grid.EditScalingOrFormula.Enabled = False
                    grid.SelectScaling.Enabled = False
                    ' This call passes False as its last two arguments, unlike the other branches.
                    e.BpBar.ChangeItem(20, grid, , , False, False)
                Else
                    Dim grid As New ValnoTix.EditSelectScalingAndFormulaRowControl
                    e.BpBar.ChangeItem(20, grid)
                    grid.EditScalingOrFormula.Enabled = True
                    grid.SelectScaling.Enabled = True
                    ' For an item not on a shared axis, the item's own FormulaID takes priority
                    ' over ScalingID, and whichever is shown is also validated.
                    Dim formulaId As String = e.GetItemValue("FormulaID")
                    If formulaId = "" Then
                        e.BpBar.ChangeItem(20, grid, CStr(e.GetItemValue("ScalingID")),, Not e.GetBpAsseCondiviso)
                        e.VerificaCorrettezzaScalings(e.GetItemValue("ScalingID"))
                    Else
                        e.BpBar.ChangeItem(20, grid, CStr(e.GetItemValue("FormulaID")),, Not e.GetBpAsseCondiviso)
                        e.VerificaCorrettezzaFormulas(e.GetItemValue("FormulaID"))
                    End If
                End If
            End If
        Catch aaa As Exception
            ' Any exception in the setup is logged, and item 20 is left in whatever state it had
            ' reached.
            SuperDebugPrintError(aaa.Message)
        End Try
    End Sub

End Module
End Namespace
