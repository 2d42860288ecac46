' Edits from a property panel, group-link buttons and toolbar buttons are applied to the
' calibration value row that Values_Navigator.BindingSource currently points at.
' HandlePropertyItemChanged works out what was edited, writes it into that DataRow, then runs the
' shared checks and reloads the panel through LoadDataOfCurrentCalibrationValueRecord. Type
' changes are routed through VALUES_TYPES_LIST_SelectedIndexChanged_code, which allows type 50 or
' type 10 only when no other record already holds it. Most steps that change the grid are wrapped
' in CalibrationImporter.SaveSuperGridState and RestoreSuperGridState for VALUES_ALL.
#Region " DEFINIZIONI GLOBALI "

Imports DevComponents.DotNetBar
Imports RemoteDeviceManagementInterface.CommunicationMediaInterface
Imports Remotable32AgentInterface
Imports BRISATIXDbClassLibrary.CymeTix
Imports BRISATIXDbClassLibrary.BRISATIXDeviceCreatorSharedFunctionsModule
Imports BRISATIXDbClassLibrary.IxdeLioSharedFunctionsModule
Imports GallaNor.CommonModuleAC
Imports ValnoTix
Imports LandaVik.StringModule
Imports ZalreTra.CheckSum
Imports Microsoft.VisualBasic.FileIO
Imports DeviceCalibration
Imports DeviceContext
Imports DeviceEditorControlRegistry
Imports DeviceEditorHost

Namespace IxdeLio
Partial Public Class Values_Control
    Inherits UserControl

#End Region

    ''' <summary>
    ''' Applies one property-panel edit to the current calibration value row. Nothing happens while
    ''' EditorFlagFillingControls is set, when EditorFlagValuesBound is clear, or when the item has no name or is
    ''' disabled. Any accepted change triggers the shared re-checks and a panel reload at the end.
    ''' </summary>
    Private Sub HandlePropertyItemChanged(sender As Object, e As EventArgs)
        Dim formatWasChanged As Boolean
        Dim propertyControl As PropertyControl = CType(sender, PropertyControl)
        Dim groupIndex As Integer = 0
        Dim group As Types.propertyGroup = Nothing
        Dim itemIndex As Integer = 0
        Dim item As Types.propertyItem = Nothing
        Dim subItemName As String = ""
        Dim eventName As String = ""
        Dim newValue As Object = Nothing
        ' GetLatestEventAttributes fills all seven locals by reference. item, subItemName,
        ' eventName and newValue describe the edit that raised this event, and itemIndex is later
        ' used to update the matching ValuesBar entry.
        propertyControl.GetLatestEventAttributes(groupIndex, group, itemIndex, item, subItemName, eventName, newValue)
        ' textColor and valueError are passed by reference to every SaveTextValue call below.
        Dim textColor As Color = SystemColors.WindowText
        Dim valueError As Boolean = False
        ' changed is the only thing that decides whether the closing block of re-checks and the
        ' panel reload runs.
        Dim changed As Boolean = False

        If Not ControlRegistry.EditorFlagFillingControls Then
            If ControlRegistry.EditorFlagValuesBound Then
                If item.Name <> "" And item.Enabled Then
                    Select Case item.PropertyItemType
                        Case Types.PROPERTYCONTROL_ITEMTYPE.ButtonEdit
                            Select Case item.Name
                                ' Button items act only on Click. Any other event for these
                                ' sub-items leaves changed False, so nothing is re-checked.
                                Case "Var_ScalingOrFormulaID"
                                    Select Case subItemName
                                        Case "EditScalingOrFormula"
                                            If eventName = "Click" Then
                                                ' changed is set whatever the editor does, so a
                                                ' click always leads to the re-checks and a reload.
                                                Editazione_Scaling_Or_Formula_Code()
                                                changed = True
                                            End If
                                        Case "SelectScaling"
                                            If eventName = "Click" Then
                                                ' The row's current Var_ScalingID is the starting
                                                ' value. The value saved afterwards is whatever
                                                ' scalingId holds once SelectCalibrationScaling
                                                ' returns True.
                                                Dim scalingId As String = StringaNonNull(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, "Var_ScalingID")
                                                If CalibrationImporter.SelectCalibrationScaling(scalingId) Then
                                                    ' Scaling and formula exclude each other here:
                                                    ' choosing a scaling blanks Var_FormulaID. changed
                                                    ' is set first only when a formula was really
                                                    ' cleared, because that counts as a change even if
                                                    ' the save below fails.
                                                    changed = StringaNonNull(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_FormulaID")) <> ""
                                                    CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_FormulaID") = ""
                                                    If CalibrationImporter.SaveTextValue(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, "Var_ScalingID", scalingId, True, textColor, valueError, False, False) Then
                                                        ' After a successful save, the representation type
                                                        ' and min/max are recalculated at once. The closing
                                                        ' block then runs the same call again.
                                                        ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(CType(Values_Navigator.BindingSource.Current, DataRowView).Row)
                                                        changed = True
                                                    End If
                                                End If
                                            End If
                                        Case "SelectFormula"
                                            If eventName = "Click" Then
                                                ' This mirrors the scaling branch, but choosing a
                                                ' formula leaves Var_ScalingID as it is.
                                                Dim formulaId As String = StringaNonNull(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, "Var_FormulaID")
                                                If CalibrationImporter.SelectCalibrationFormula(formulaId) Then
                                                    If CalibrationImporter.SaveTextValue(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, "Var_FormulaID", formulaId, True, textColor, valueError, False, False) Then
                                                        ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(CType(Values_Navigator.BindingSource.Current, DataRowView).Row)
                                                        changed = True
                                                    End If
                                                End If
                                            End If
                                    End Select
                            End Select

                        Case Types.PROPERTYCONTROL_ITEMTYPE.ComboBox
                            Select Case item.Name
                                Case "Type"
                                    ' newValue holds the display name. It is mapped to a numeric
                                    ' id and compared with the type the importer reports for the
                                    ' row, so choosing the same type again does nothing.
                                    Dim typeId As Integer = GetTypeIdByName(CStr(newValue))
                                    Dim newToolTip As String
                                    Dim acceptedTypeId As Integer
                                    If typeId <> CalibrationImporter.GetVariableType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row) Then
                                        newToolTip = ""
                                        acceptedTypeId = typeId
                                        ' newToolTip is blanked first, so the bar's tooltip is
                                        ' cleared unless the routine sets one, as it does when
                                        ' type 50 is accepted.
                                        VALUES_TYPES_LIST_SelectedIndexChanged_code(typeId, acceptedTypeId, newToolTip)
                                        ' On rejection the bar item is put back to the id that was
                                        ' kept, padded to two digits: a kept type 5 shows as "05".
                                        ' When the type is accepted, only the tooltip is updated.
                                        If acceptedTypeId <> typeId Then
                                            ValuesBar.ChangeItem(itemIndex, Nothing, CStr(acceptedTypeId).PadLeft(2, "0"c), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, newToolTip)
                                        Else
                                            ValuesBar.ChangeItem(itemIndex, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, newToolTip)
                                        End If
                                        ' changed is set even when the type was rejected, so the
                                        ' re-checks and reload still run.
                                        changed = True
                                    End If
                                Case "SubType"
                                    Dim subTypeId As Integer = GetSubTypeIdByName(CStr(newValue))
                                    ' The new sub-type is checked twice: first against GetSubType,
                                    ' then against the raw SubType column. The column is written
                                    ' only if it differs. A failing conversion is caught and
                                    ' printed, and changed still becomes True.
                                    If subTypeId <> CalibrationImporter.GetSubType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row) Then
                                        Try
                                            If CInt(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("SubType")) <> subTypeId Then
                                                CType(Values_Navigator.BindingSource.Current, DataRowView).Row("SubType") = subTypeId
                                                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                                CalibrationImporter.UpdateChangeFlagAndRefresh()
                                            End If
                                        Catch ex As Exception
                                            SuperDebugPrintError(ex.Message)
                                        End Try
                                        changed = True
                                    End If
                                Case "Var_RepresentationType"
                                    Dim representationName As String = CStr(newValue)
                                    Dim representationType As Integer
                                    ' Representation codes are stored multiplied by 256. For the
                                    ' signed name the code comes from the Signed column, giving
                                    ' 256 when it is true and 0 when it is not. Any other name
                                    ' uses the code found in the tuple list, so a found code of 3
                                    ' is stored as 768.
                                    If representationName = SignedTypeName Then
                                        If CBool(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Signed")) Then
                                            representationType = 256
                                        Else
                                            representationType = 0
                                        End If
                                    Else
                                        representationType = CInt(CalibrationImporter.FindRepresentationType(CalibrationValues_FULL_RepresentationType_Tuple_List, representationName)) * 256
                                    End If
                                    If representationType <> CalibrationImporter.GetRepresentationType(CType(Values_Navigator.BindingSource.Current, DataRowView).Row) Then
                                        Try
                                            If CInt(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_RepresentationType")) <> representationType Then
                                                CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_RepresentationType") = representationType
                                                ' Once the representation changes, the row's format
                                                ' is recalculated using the device's ElfOriented
                                                ' setting before the change is flagged.
                                                ActiveDevice.CurrentDevice.RicalcolaFormatoInRigaCalibrationValue(ActiveDevice.CurrentDevice.ElfOriented, CType(Values_Navigator.BindingSource.Current, DataRowView).Row, formatWasChanged, False)
                                                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                                CalibrationImporter.UpdateChangeFlagAndRefresh()
                                            End If
                                        Catch ex As Exception
                                            SuperDebugPrintError(ex.Message)
                                        End Try
                                        changed = True
                                    End If
                            End Select

                        Case Types.PROPERTYCONTROL_ITEMTYPE.TextBox, Types.PROPERTYCONTROL_ITEMTYPE.NumericTextBox
                            ' TextBox and NumericTextBox items share one path. The Notes case
                            ' saves its text here, and the shared save below then runs for Notes
                            ' as well.
                            Dim textValue As String = CStr(newValue)
                            Select Case item.Name
                                Case "Notes"
                                    If CalibrationImporter.SaveTextValue(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, item.Name, textValue, True, textColor, valueError, False, False) Then changed = True
                                Case "Var_MinEdit"
                                    ' For invalid text the stored value is turned back into text,
                                    ' so the shared save rewrites the existing value. Valid text
                                    ' is replaced by its scaled form from FormatVariableValue.
                                    Dim conversionError As Boolean = TextIsNotANumber(textValue)
                                    If conversionError Then
                                        textValue = GallaNor.MathModule.PreciseRepresentation(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row(item.Name)))
                                    Else
                                        FormatVariableValue("Var_", CType(Values_Navigator.BindingSource.Current, DataRowView), textValue)
                                    End If
                                Case "Var_MaxEdit"
                                    Dim conversionError As Boolean = TextIsNotANumber(textValue)
                                    If conversionError Then
                                        textValue = GallaNor.MathModule.PreciseRepresentation(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row(item.Name)))
                                    Else
                                        FormatVariableValue("Var_", CType(Values_Navigator.BindingSource.Current, DataRowView), textValue)
                                    End If
                            End Select
                            ' Every text item reaches this save, whatever its name. Only a
                            ' successful save recalculates min/max and refreshes the limit
                            ' colours.
                            If CalibrationImporter.SaveTextValue(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, item.Name, textValue, True, textColor, valueError, False, False) Then
                                changed = True
                                RicalcoloMinMax()
                                CheckMinEditMaxEditColors()
                            End If
                            ' The bar item gets textValue even when the save failed, so it shows
                            ' the restored or scaled text rather than what was typed.
                            ValuesBar.ChangeItem(itemIndex, Nothing, textValue, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                        Case Types.PROPERTYCONTROL_ITEMTYPE.CheckBox
                            Dim checkedValue As Boolean = CBool(newValue)
                            ' The column is written only when its value differs. The write and
                            ' refresh are wrapped in the VALUES_ALL grid state save and restore.
                            If Convert.ToBoolean(CType(Values_Navigator.BindingSource.Current, DataRowView).Row(item.Name)) <> checkedValue Then
                                CalibrationImporter.SaveSuperGridState(VALUES_ALL)
                                CType(Values_Navigator.BindingSource.Current, DataRowView).Row(item.Name) = checkedValue
                                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                CalibrationImporter.UpdateChangeFlagAndRefresh()
                                CalibrationImporter.RestoreSuperGridState(VALUES_ALL)
                                changed = True
                            End If
                    End Select

                    If changed Then
                        ' After a MinEdit or MaxEdit change, bar items 22 and 25 are both
                        ' refreshed. Item 22 gets the Var_MinEdit text with range Var_Min to
                        ' Var_MaxEdit, and item 25 gets the Var_MaxEdit text with range
                        ' Var_MinEdit to Var_Max, so each edit limit is bounded by the other.
                        If item.Name.Contains("MaxEdit") Or item.Name.Contains("MinEdit") Then
                            ValuesBar.ChangeItem(22, Nothing, NUM_to_STRINGA_decimali_significativi(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_MinEdit")), 10, "."), Nothing, Nothing, Nothing, Nothing, Nothing, CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Min")), CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_MaxEdit")), Nothing)
                            ValuesBar.ChangeItem(25, Nothing, NUM_to_STRINGA_decimali_significativi(CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_MaxEdit")), 10, "."), Nothing, Nothing, Nothing, Nothing, Nothing, CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_MinEdit")), CDbl(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Max")), Nothing)
                        End If
                        ' The order is fixed: address and size checks, then byte count, then
                        ' representation and min/max, and last the panel reload, so the reload
                        ' shows values after every check has run.
                        VerificaIndirizzoESizePerDatabaseNonELF(CType(Values_Navigator.BindingSource.Current, DataRowView).Row)
                        VerificaNByteSingleCalibrationValue(CType(Values_Navigator.BindingSource.Current, DataRowView).Row)
                        ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(CType(Values_Navigator.BindingSource.Current, DataRowView).Row)
                        LoadDataOfCurrentCalibrationValueRecord()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' True for Nothing, which ValVirgoleDouble flags, and for text that it cannot read as a
    ''' number and reads as 0 without flagging. Text that it reads as empty counts as 0, as there.
    ''' </summary>
    Friend Shared Function TextIsNotANumber(ByVal text As String) As Boolean
        If text Is Nothing Then Return True
        ' Commas become dots, so "1,5" reads as 1.5 under invariant culture. A grouped number such
        ' as "1,000" becomes "1.000" and reads as 1. Text containing "(" is passed through
        ' RimuoviContenutoParentesi before parsing.
        text = text.Replace(",", ".")
        If text.Contains("(") Then text = RimuoviContenutoParentesi(text)
        Dim parsedValue As Double
        ' Text that is empty after cleanup returns False, so it is not treated as an error. Text
        ' such as "12abc" returns True.
        Return text <> "" AndAlso Not Double.TryParse(text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, parsedValue)
    End Function

    ''' <summary>
    ''' The text is parsed, scaled for the current row and written back into value. The caller runs
    ''' it only after TextIsNotANumber has accepted the text.
    ''' </summary>
    Private Sub FormatVariableValue(prefix As String, rowView As DataRowView, ByRef value As String)
        Dim nByteSingleValue As Integer = CInt(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("NByteSingleValue"))
        Dim valueText As String = value
        Dim scaledValue As Object
        Dim conversionError As Boolean = False
        ' conversionError is not checked here, because the caller has already rejected text that
        ' cannot be read as a number.
        scaledValue = CDbl(ValVirgoleDouble(valueText, conversionError))
        ' scaledValue is declared as Object so it can go to ApplyScalingToValue. Whatever it holds
        ' afterwards is formatted back into value.
        CalibrationImporter.ApplyScalingToValue("Var_", CType(Values_Navigator.BindingSource.Current, DataRowView), scaledValue)
        value = GallaNor.MathModule.PreciseRepresentation(CDbl(scaledValue))
    End Sub

    ''' <summary>
    ''' Sets acceptedTypeCodeNumber to the type actually kept. It starts equal to the request and is
    ''' reset to the row's current Type when a uniqueness rule rejects the request. Nothing happens
    ''' unless EditorFlagValuesBound is set, the request is above zero and it differs from the row's Type.
    ''' </summary>
    Public Sub VALUES_TYPES_LIST_SelectedIndexChanged_code(requestedTypeCodeNumber As Integer, ByRef acceptedTypeCodeNumber As Integer, ByRef newToolTip As String)
        acceptedTypeCodeNumber = requestedTypeCodeNumber
        If ControlRegistry.EditorFlagValuesBound Then
            Try
                If requestedTypeCodeNumber > 0 Then
                    ' The row is taken from List at the current Position, which is the same item
                    ' that Current returns elsewhere.
                    Dim currentRow As DataRow = CType(Values_Navigator.BindingSource.List(Values_Navigator.BindingSource.Position), DataRowView).Row
                    If CInt(currentRow("Type")) <> requestedTypeCodeNumber Then
                        ' Grid state is saved before any rule runs and restored at the end of this
                        ' branch on both the accepted and the rejected path.
                        CalibrationImporter.SaveSuperGridState(VALUES_ALL)
                        ' Type 50 may be held by only one record. If one already exists, message
                        ' 90 is shown and the kept type falls back to the row's Type. Otherwise
                        ' the naming-convention tooltip is returned to the caller.
                        If requestedTypeCodeNumber = 50 Then
                            If NameAndDateRecordAlreadyExistsInCalibrationValues() Then
                                Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 90, New String() {})
                                acceptedTypeCodeNumber = CInt(currentRow("Type"))
                            Else
                                newToolTip = VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "NAMEANDDATEFIELD_CONVENTION", New String() {})
                            End If
                        End If
                        ' Type 10 follows the same rule with message 91. When it is accepted, the
                        ' existing SubType must be one of the checksum types in SubTypeIDList,
                        ' otherwise it is reset to ByteSum.
                        If requestedTypeCodeNumber = 10 Then
                            If CheckSumRecordAlreadyExistsInCalibrationValues() Then
                                Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 91, New String() {})
                                acceptedTypeCodeNumber = CInt(currentRow("Type"))
                            Else
                                Dim checkSumType As SolteViaSumTypeId = CType(CUShort(currentRow("SubType")), SolteViaSumTypeId)
                                If Not SubTypeIDList.Contains(checkSumType) Then currentRow("SubType") = SolteViaSumTypeId.ByteSum
                            End If
                        ElseIf acceptedTypeCodeNumber = requestedTypeCodeNumber Then
                            If CInt(currentRow("SubType")) <> 0 Then currentRow("SubType") = 0
                        End If
                        If acceptedTypeCodeNumber = requestedTypeCodeNumber Then
                            ' BeginEdit and EndEdit group the Type write with the three follow-up
                            ' checks, so the row is committed once with all of them applied.
                            currentRow.BeginEdit()
                            currentRow("Type") = requestedTypeCodeNumber
                            ActiveDevice.CurrentDevice.CheckRepresentationTypeIfCalibrationValue_And_CalculateMinMaxForCalibrationVariable(currentRow)
                            ActiveDevice.CurrentDevice.CalibrationValue_VerificaFormatoStringhe(currentRow)
                            ActiveDevice.CurrentDevice.CalibrationValue_VerificaUseMaxSize(currentRow)
                            currentRow.EndEdit()
                            CalibrationImporter.UpdateChangeFlagAndRefresh()
                            LoadDataOfCurrentCalibrationValueRecord()
                        End If
                        CalibrationImporter.RestoreSuperGridState(VALUES_ALL)
                    End If
                End If
            Catch ex As Exception
                SuperDebugPrintError(ex.Message)
            End Try
        End If
    End Sub

    Private Sub VALUES_eliminaLinkAGruppo_Click(sender As Object, e As EventArgs) Handles VALUES_eliminaLinkAGruppo.Click
        ' The link is removed using the ID of the row holding the first selected cell. An empty
        ' new group id with that ID as the removed one tells UpdateGroupIdFromGrid to unlink.
        If Values_Groups.Rows.Count > 0 Then
            If Values_Groups.SelectedCells.Count > 0 Then
                CalibrationImporter.SaveSuperGridState(VALUES_ALL)
                CalibrationImporter.UpdateGroupIdFromGrid(Values_Navigator, Values_Groups, "", CStr(Values_Groups.Rows(Values_Groups.SelectedCells(0).RowIndex).Cells("ID").Value))
                ' The remove button stays enabled only while a row is still selected after the
                ' grid has been updated.
                VALUES_eliminaLinkAGruppo.Enabled = Values_Groups.SelectedRows.Count > 0
                CalibrationImporter.RestoreSuperGridState(VALUES_ALL)
            End If
        End If
    End Sub

    Private Sub VALUES_AggiungiLinkAGruppo_Click(sender As Object, e As EventArgs) Handles VALUES_AggiungiLinkAGruppo.Click
        Dim groupId As String
        Dim alreadyLinked As Boolean
        If VALUES_AvailableGroups.Rows.Count > 0 Then
            ' Exactly one available group must be selected. The loop stops adding a group that is
            ' already linked to the current row.
            If VALUES_AvailableGroups.SelectedRows.Count = 1 Then
                groupId = CStr(VALUES_AvailableGroups.SelectedRows(0).Cells("ID").Value)
                For i As Integer = 0 To Values_Groups.Rows.Count - 1
                    If CStr(Values_Groups.Rows(i).Cells("ID").Value) = groupId Then
                        alreadyLinked = True
                        Exit For
                    End If
                Next
                If Not alreadyLinked Then
                    CalibrationImporter.SaveSuperGridState(VALUES_ALL)
                    ' Adding passes the new group id and an empty id for removal, the reverse of
                    ' the unlink call.
                    CalibrationImporter.UpdateGroupIdFromGrid(Values_Navigator, Values_Groups, groupId, "")
                    VALUES_eliminaLinkAGruppo.Enabled = Values_Groups.SelectedRows.Count > 0
                    CalibrationImporter.RestoreSuperGridState(VALUES_ALL)
                End If
            End If
        End If
    End Sub

    Private Sub ToggleAutomaticValidation(sender As Object, e As EventArgs) Handles Values_Pulsante_validazione.Click
        ' A click can only turn automatic validation on for the session, never off, and mirrors
        ' the flag into the descriptor's checkbox. Validation itself runs on every click.
        If Not Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag Then
            Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag = True
            EditorStartup.CurrentDescriptor.AutomaticValidationIsEnabledDuringCurrentSession.Checked = Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag
        End If
        CalibrationImporter.RunAutomaticValidation()
    End Sub

    Private Sub ExportCalibrationValues(sender As Object, e As EventArgs) Handles Values_pulsante_Esporta.Click
        ' The table name, the VALUES_ALL grid and the navigator are handed to
        ' ImportTargetDescriptors, which does all the work.
        CalibrationImporter.ImportTargetDescriptors("CalibrationValues", VALUES_ALL, Values_Navigator)
    End Sub

    Private Sub OnDeleteClick(sender As Object, e As EventArgs) Handles Values_Pulsante_Elimina.Click
        ' Deletion is done entirely by DeleteCalibrationValueCode.
        DeleteCalibrationValueCode()
    End Sub

End Class
End Namespace
