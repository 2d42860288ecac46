' Refreshes a BpControl's breakpoint property bar from the current navigator row, and handles the
' events of the array tab control and the ARRAY_ALL grid. AggiornaVariabiliModificabiliBpArray is
' the entry point. It reads the current row and sets item 20 from the formula or scaling ID. It
' then uses the row Type and the prefixed FactoryName column to decide whether the axis is shared,
' loading righessecondiviso when it is. Finally it hands off to the shared-axis method, the
' SenzaAssi method, or AssiInclusi. The filling-controls flag stays raised for the whole refresh
' and is restored on the last line. The grid handlers do nothing while ShowDetails is set, except
' for the column-header click.
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar
Imports GallaNor
Imports IxneLor
Imports LandaVik
Imports ValnoTix
Imports DeviceCalibration.CalibrationImporter
Imports DeviceContext.ActiveDevice.DeviceDatabase

Namespace IxdeLio
Partial Public Class ArrayContainerControl
    Inherits UserControl

#Region " --> Commento "

#End Region

#Region " --> Membri "

#End Region

#Region " --> Costruttori "

#End Region

#Region " --> Dichiarazioni di metodi "


    ''' <summary>
    ''' Runs only for a non-shared axis when the row Type is in 72–75 and GetSection is nonzero.
    ''' Groups 3, 2 and 8 get False as their third argument. The same eight items are then touched
    ''' in two passes: the first passes False as the fifth argument and the second passes False as
    ''' the sixth, so each pass changes a different property slot.
    ''' </summary>
    Public Sub AggiornaVariabiliModificabiliBpArray_SenzaAssi(ByVal V_Control As BpControl, ByVal prefisso As String, ByVal riga As DataRow)
        'NON VISIBILE LE VARIABILI NASCOSTE PER ASSI NON CONDIVISI
        V_Control.BpBar.ChangeGroup(3, Nothing, False, Nothing)
        V_Control.BpBar.ChangeGroup(2, Nothing, False, Nothing)
        V_Control.BpBar.ChangeGroup(8, Nothing, False, Nothing)

        V_Control.BpBar.ChangeItem(90, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(20, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(22, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(25, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(21, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(26, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(33, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(34, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        ' A new EditSelectRowControl is created on every call and handed to item 93, replacing
        ' whatever control that item held before.
        Dim SelectControllo As New EditSelectRowControl
        V_Control.BpBar.ChangeItem(93, SelectControllo, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(94, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        V_Control.BpBar.ChangeItem(90, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(20, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(22, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(25, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(21, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(26, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(33, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(34, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)


        V_Control.BpBar.ChangeItem(92, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        ' Item 91 gets text and True, True only when the prefix is neither "Var_" nor
        ' "BreakPoint3_" and the row has a prefixed Count column. For example, prefix
        ' "BreakPoint1_" with BreakPoint1_Count = 5 gives text "5". Every other case passes False,
        ' False.
        If prefisso <> "Var_" And prefisso <> "BreakPoint3_" Then
            If riga.Table.Columns.Contains(prefisso & "Count") Then
                V_Control.BpBar.ChangeItem(91, Nothing, CStr(riga(prefisso & "Count")), Nothing, True, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Else
                V_Control.BpBar.ChangeItem(91, Nothing, Nothing, Nothing, False, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            End If
        Else
            V_Control.BpBar.ChangeItem(91, Nothing, Nothing, Nothing, False, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Runs only when GetBpAsseCondiviso is True. Field values come from the first shared-axis row
    ''' in righessecondiviso rather than from riga. The only exception is the reference channel,
    ''' which can fall back to riga.
    ''' </summary>
    Public Sub AggiornaVariabiliModificabiliBpArray_AssiCondivisi(ByVal V_Control As BpControl, ByVal prefisso As String, ByVal riga As DataRow)
        ' The same three groups that the SenzaAssi method sets to False are set to True here.
        V_Control.BpBar.ChangeGroup(3, Nothing, True, Nothing)
        V_Control.BpBar.ChangeGroup(2, Nothing, True, Nothing)
        V_Control.BpBar.ChangeGroup(8, Nothing, True, Nothing)


        V_Control.BpBar.ChangeItem(20, Nothing, Nothing, Nothing, False, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(33, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(34, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ' Item 92's sixth argument is True for every prefix except "Var_".
        V_Control.BpBar.ChangeItem(92, Nothing, Nothing, Nothing, False, prefisso <> "Var_", Nothing, Nothing, Double.NaN, Double.NaN, Nothing)


        V_Control.BpBar.ChangeItem(90, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        Dim SelectControllo As New EditSelectRowControl
        ' This EditSelectRowControl has its edit command hidden and its select and clear commands
        ' disabled. Item 94's sixth argument then depends on whether the new control's
        ' VariableName text is non-blank.
        V_Control.BpBar.ChangeItem(93, SelectControllo, Nothing, Nothing, False, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        SelectControllo.EditCommand.Visible = False
        SelectControllo.SelectCommand.Enabled = False
        SelectControllo.ClearCommand.Enabled = False
        V_Control.BpBar.ChangeItem(94, Nothing, Nothing, Nothing, False, SelectControllo.VariableName.Text.Trim <> "", Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        ' This second pass sets the fifth argument to False on the same items. Item 26
        ' additionally gets True as its sixth argument.
        V_Control.BpBar.ChangeItem(90, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(20, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(22, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(25, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(21, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(26, Nothing, Nothing, Nothing, False, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)


        V_Control.BpBar.ChangeItem(33, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        V_Control.BpBar.ChangeItem(34, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)


        V_Control.BpBar.ChangeItem(92, Nothing, Nothing, Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        V_Control.BpBar.ChangeItem(91, Nothing, Nothing, Nothing, False, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        ' Values are copied only when exactly one shared-axis row matched. Zero rows, or more than
        ' one, fall through to the Else branch, which blanks the fields.
        If V_Control.righessecondiviso.Length = 1 Then
            V_Control.BpBar.ChangeItem(90, Nothing, CStr(V_Control.righessecondiviso(0)("BreakPoint1_Label")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            ' Items 22 and 25 receive bounds in their ninth and tenth arguments; every other call
            ' passes NaN there. The editable minimum is bounded by Min and MaxEdit, and the
            ' editable maximum by MinEdit and Max. With Min=0, MinEdit=10, MaxEdit=90, Max=100:
            ' item 22 shows 10 with bounds 0..90, and item 25 shows 90 with bounds 10..100.
            V_Control.BpBar.ChangeItem(22, Nothing, NUM_to_STRINGA_decimali_significativi(CDbl(V_Control.righessecondiviso(0)("BreakPoint1_MinEdit")), 10, "."), Nothing, Nothing, Nothing, Nothing, Nothing, CDbl(V_Control.righessecondiviso(0)("BreakPoint1_Min")), CDbl(V_Control.righessecondiviso(0)("BreakPoint1_MaxEdit")), Nothing)
            V_Control.BpBar.ChangeItem(25, Nothing, NUM_to_STRINGA_decimali_significativi(CDbl(V_Control.righessecondiviso(0)("BreakPoint1_MaxEdit")), 10, "."), Nothing, Nothing, Nothing, Nothing, Nothing, CDbl(V_Control.righessecondiviso(0)("BreakPoint1_MinEdit")), CDbl(V_Control.righessecondiviso(0)("BreakPoint1_Max")), Nothing)
            V_Control.BpBar.ChangeItem(21, Nothing, NUM_to_STRINGA_decimali_significativi(CDbl(V_Control.righessecondiviso(0)("BreakPoint1_Min")), 10, "."), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            V_Control.BpBar.ChangeItem(26, Nothing, NUM_to_STRINGA_decimali_significativi(CDbl(V_Control.righessecondiviso(0)("BreakPoint1_Max")), 10, "."), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            V_Control.BpBar.ChangeItem(92, Nothing, V_Control.GetDescrizioneMonotonicityDaIDMonotonicy(CInt(V_Control.righessecondiviso(0)("BreakPoint1_Monotonicity"))), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            ' Both branches write the same format text. Only the error mark on item 33 differs,
            ' and it follows FormatoCorretto.
            If Not FormatoCorretto(CStr(V_Control.righessecondiviso(0)("BreakPoint1_Format"))) Then
                V_Control.BpBar.SetItemIsInError(33, True)
                V_Control.BpBar.ChangeItem(33, Nothing, CStr(V_Control.righessecondiviso(0)("BreakPoint1_Format")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Else
                V_Control.BpBar.SetItemIsInError(33, False)
                V_Control.BpBar.ChangeItem(33, Nothing, CStr(V_Control.righessecondiviso(0)("BreakPoint1_Format")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            End If
            V_Control.BpBar.ChangeItem(34, Nothing, CStr(V_Control.righessecondiviso(0)("BreakPoint1_Unit")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)


            'è stata cambiata la condizione per il caso degli assi condivisi:
            'se in righessecondiviso è presente il ReferenceChannel allora
            'verrà preso da quest'ultimo altrimenti verrà preso quello del
            'record bp controller

            Dim VarName As String = CStr(V_Control.righessecondiviso(0)("BreakPoint1_ReferenceChannel"))
            ' VarNameDiffFrom_ records whether the shared-axis row itself had a reference channel.
            ' Only when it did not, and the custom-channel setting allows it, is riga's prefixed
            ' ReferenceChannel read and trimmed instead.
            Dim VarNameDiffFrom_ As Boolean = (VarName <> "")
            If (Not VarNameDiffFrom_) Then
                If ACustomReferenceChannelCanBeSetForCurveOrMapWithSharedAxisWithoutReferenceChannel() Then
                    If riga.Table.Columns.Contains(prefisso + "ReferenceChannel") Then
                        VarName = CStr(riga(prefisso + "ReferenceChannel")).Trim
                    End If
                End If
            End If

            ' Selection is enabled only when the setting allows it and the shared row had no
            ' channel. A channel that comes from the shared axis therefore stays locked. If the
            ' shared row has "CH1", VariableEnable is False. If it has "", VariableEnable equals
            ' the setting.
            Dim VariableEnable As Boolean = False
            If ACustomReferenceChannelCanBeSetForCurveOrMapWithSharedAxisWithoutReferenceChannel() Then
                VariableEnable = Not VarNameDiffFrom_
            End If

            ' A second new EditSelectRowControl replaces the one configured above. The disabled
            ' commands set earlier therefore do not carry over; this control's commands follow
            ' VariableEnable instead.
            SelectControllo = New EditSelectRowControl

            V_Control.BpBar.ChangeItem(93, SelectControllo, VarName, Nothing, VariableEnable, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            SelectControllo.SelectCommand.Enabled = VariableEnable
            SelectControllo.ClearCommand.Enabled = VariableEnable
            ' Item 94's sixth argument is True exactly when a reference channel name was found,
            ' either from the shared row or from the fallback.
            V_Control.BpBar.ChangeItem(94, Nothing, Nothing, Nothing, Nothing, VarName <> "", Nothing, Nothing, Double.NaN, Double.NaN, Nothing)


            Dim ScalingID As String = ""
            Dim FormulaID As String = ""

            ' Each ID is read only if the shared-axis table has that column; a missing column
            ' leaves it "".
            If V_Control.righessecondiviso(0).Table.Columns.Contains("BreakPoint1_ScalingID") Then ScalingID = CStr(V_Control.righessecondiviso(0)("BreakPoint1_ScalingID"))
            If V_Control.righessecondiviso(0).Table.Columns.Contains("BreakPoint1_FormulaID") Then FormulaID = CStr(V_Control.righessecondiviso(0)("BreakPoint1_FormulaID"))

            ' A non-empty FormulaID takes precedence over ScalingID, just as it does for riga in
            ' the main method.
            If FormulaID <> "" Then
                V_Control.BpBar.ChangeItem(20, Nothing, FormulaID, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Else
                V_Control.BpBar.ChangeItem(20, Nothing, ScalingID, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            End If

            ' The column check is made against the device table named NomeTabella. The value
            ' itself is read from the shared-axis row.
            If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(NomeTabella).Columns.Contains("BreakPoint1_Count") Then
                V_Control.BpBar.ChangeItem(91, Nothing, CStr(V_Control.righessecondiviso(0)("BreakPoint1_Count")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            End If

            ' This is called last in the matched branch, after every value has been read from the
            ' shared row.
            AzzeraParametriBpseSharedAxis(riga, prefisso)
        Else ' ASSE CONDIVISO NON TROVATO
            ' No unique shared axis was found. All values are blanked, and item 92 falls back to
            ' the first entry of MonotonicityNameList.
            V_Control.BpBar.ChangeItem(90, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            V_Control.BpBar.ChangeItem(22, Nothing, "", Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            V_Control.BpBar.ChangeItem(25, Nothing, "", Nothing, False, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            V_Control.BpBar.ChangeItem(21, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            V_Control.BpBar.ChangeItem(26, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)


            V_Control.BpBar.ChangeItem(92, Nothing, V_Control.MonotonicityNameList(0), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            V_Control.BpBar.ChangeItem(33, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            V_Control.BpBar.ChangeItem(34, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            V_Control.BpBar.ChangeItem(93, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            V_Control.BpBar.ChangeItem(94, Nothing, "", Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)


            V_Control.BpBar.ChangeItem(91, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Entry point for refreshing a breakpoint bar from the current navigator record. It does
    ''' nothing if the navigator is not initialised or its list is empty. Both exits come before the
    ''' filling flag is changed.
    ''' </summary>
    Sub AggiornaVariabiliModificabiliBpArray(ByVal V_Control As BpControl, ByVal prefisso As String)
        If Not (Navigator_inizializzato) Then
            Exit Sub
        End If

        If Not (Me.MyNavigator.BindingSource.List.Count > 0) Then
            Exit Sub
        End If

        ' The current binding item is expected to be a DataRowView over the calibration row.
        Dim riga As DataRow = DirectCast(Me.MyNavigator.BindingSource.Current, DataRowView).Row
        ' ElfVarType stays 0 unless the device is ELF oriented and the row has an ELFVarType
        ' column.
        Dim ElfVarType As Byte = CType(0, Byte)
        If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented And riga.Table.Columns.Contains("ELFVarType") Then
            ElfVarType = CByte(riga("ELFVarType"))
        End If
        ' ExchangeFillingControlsFlag(True) returns the previous flag and the last line of this method
        ' restores it. Every path between here and that restore must reach it, so new early
        ' returns belong above this line.
        Dim initialRowUpdateFlag As Boolean = ExchangeFillingControlsFlag(True)


        V_Control.BpBar.ChangeItem(20, Nothing, "", Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        Dim ScalingID As String = ""
        Dim FormulaID As String = ""

        If riga.Table.Columns.Contains(prefisso & "ScalingID") Then ScalingID = CStr(riga(prefisso & "ScalingID"))
        If riga.Table.Columns.Contains(prefisso & "FormulaID") Then FormulaID = CStr(riga(prefisso & "FormulaID"))

        ' FormulaID wins over ScalingID. If both are empty, item 20 keeps the "" written above.
        If FormulaID <> "" Then
            V_Control.BpBar.ChangeItem(20, Nothing, FormulaID, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        Else
            V_Control.BpBar.ChangeItem(20, Nothing, ScalingID, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        End If

        Dim IsEquipedTable As Boolean = False


        ' Types 72 to 75 mark an equipped table. Together with a nonzero section, this hides the
        ' min/max edit items and selects the SenzaAssi branch below.
        Select Case Convert.ToInt32(riga("Type"))
            Case 72 To 75
                IsEquipedTable = True
        End Select

        ' For types 62–65, 67 and 68, the axis counts as shared when the prefixed FactoryName
        ' column exists, whatever its value. Only then is righessecondiviso reloaded.
        Select Case Convert.ToInt32(riga("Type"))
            Case 62 To 65, 67, 68
                If Not (riga.Table.Columns.Contains(prefisso & "FactoryName")) Then
                    V_Control.BpBar.ChangeItem(96, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    V_Control.SetBpAsseCondiviso(False)
                Else
                    V_Control.BpBar.ChangeItem(96, Nothing, CStr(riga(prefisso & "FactoryName")), Nothing, True, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    V_Control.SetBpAsseCondiviso(True)
                    ' Single quotes are doubled for the DataTable filter. A factory name O'X
                    ' becomes 'O''X', so the quote cannot end the literal early.
                    V_Control.righessecondiviso = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationSharedAxes").Select("FactoryName='" + CStr(riga(prefisso & "FactoryName")).Replace("'", "''") + "' AND CalibrationTypeID='" + CStr(riga("CalibrationTypeID")).Replace("'", "''") + "'")
                End If
            Case Else
                V_Control.BpBar.ChangeItem(96, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                V_Control.SetBpAsseCondiviso(False)
        End Select

        ' Items 22 and 25 get False as their sixth argument in two cases. The first is an
        ' equispaced row whose prefix contains "BreakPoint". The second is an equipped table with
        ' a nonzero section. Otherwise they get True. For example, EquiSpaced=True with prefix
        ' "Var_" falls through to the equipped-table test.
        If riga.Table.Columns.Contains("EquiSpaced") Then
            If CBool(riga("EquiSpaced")) And prefisso.Contains("BreakPoint") Then
                V_Control.BpBar.ChangeItem(22, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                V_Control.BpBar.ChangeItem(25, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Else
                If IsEquipedTable And V_Control.GetSection() <> 0 Then
                    V_Control.BpBar.ChangeItem(22, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    V_Control.BpBar.ChangeItem(25, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                Else
                    V_Control.BpBar.ChangeItem(22, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    V_Control.BpBar.ChangeItem(25, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                End If
            End If
        Else
            If IsEquipedTable And V_Control.GetSection() <> 0 Then
                V_Control.BpBar.ChangeItem(22, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                V_Control.BpBar.ChangeItem(25, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Else
                V_Control.BpBar.ChangeItem(22, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                V_Control.BpBar.ChangeItem(25, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            End If
        End If

        ' This runs after items 22 and 25 are set, and receives the ELF type and the
        ' equipped-table result computed above.
        V_Control.CheckMinMaxVisibility_BP(V_Control, ElfVarType, IsEquipedTable)


        ' Shared axes always get False on item 95. Otherwise, the prefix "Var_" fills item 95 from
        ' the row's IncrementID column and then sets its sixth argument to True in a separate
        ' call. Every other prefix gets False.
        If V_Control.GetBpAsseCondiviso = True Then
            AggiornaVariabiliModificabiliBpArray_AssiCondivisi(V_Control, prefisso, riga)
            V_Control.BpBar.ChangeItem(95, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        Else
            If IsEquipedTable And V_Control.GetSection() <> 0 Then
                AggiornaVariabiliModificabiliBpArray_SenzaAssi(V_Control, prefisso, riga)
            Else
                'NON VISIBILE LE VARIABILI NASCOSTE PER ASSI NON CONDIVISI
                AggiornaVariabiliModificabiliBpArray_AssiInclusi(V_Control, prefisso, riga)
            End If

            If prefisso = "Var_" Then
                V_Control.BpBar.ChangeItem(95, Nothing, CStr(riga(prefisso + "IncrementID")), Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                V_Control.BpBar.ChangeItem(95, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            Else
                V_Control.BpBar.ChangeItem(95, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            End If
        End If

        ' The reference-channel check and the count refresh run while the flag is still raised.
        ' The flag is restored last.
        V_Control.CheckReferenceChannelValidity()
        ArrayBPXCOUNTChanged()
        ExchangeFillingControlsFlag(initialRowUpdateFlag)
    End Sub

#End Region

#Region " --> Dichirazioni di funzioni "

#End Region


#Region " --> Gestori di eventi "

    ''' <summary>
    ''' This handler and the tab-changed handler share the same logic. The "MainBand" tab refreshes
    ''' ArrayBar. Any other tab refreshes the BpBar of the BpControl, but only when the tab
    ''' control's first child control holds exactly one control, which is then cast to BpControl.
    ''' </summary>
    Private Sub ArrayTabControl_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ArrayTabControl.VisibleChanged
        If (CType(sender, DevComponents.DotNetBar.TabControl)).SelectedTab Is Nothing Then Exit Sub
        If (CType(sender, DevComponents.DotNetBar.TabControl)).SelectedTab.Name Is Nothing Then Exit Sub
        Select Case (CType(sender, DevComponents.DotNetBar.TabControl)).SelectedTab.Name
            Case "MainBand"
                ArrayBar.PropertyControlRefresh()
            Case Else
                If CType(sender, DevComponents.DotNetBar.TabControl).Controls(0).Controls.Count = 1 Then
                    DirectCast(CType(sender, DevComponents.DotNetBar.TabControl).Controls(0).Controls(0), BpControl).BpBar.PropertyControlRefresh()
                End If
        End Select
    End Sub


    Private Sub OnTabStripTabChanged(ByVal sender As Object, ByVal e As TabStripTabChangedEventArgs) Handles ArrayTabControl.SelectedTabChanged
        If (CType(sender, DevComponents.DotNetBar.TabControl)).SelectedTab Is Nothing Then Exit Sub
        If (CType(sender, DevComponents.DotNetBar.TabControl)).SelectedTab.Name Is Nothing Then Exit Sub
        Select Case (CType(sender, DevComponents.DotNetBar.TabControl)).SelectedTab.Name
            Case "MainBand"
                ArrayBar.PropertyControlRefresh()
            Case Else
                If CType(sender, DevComponents.DotNetBar.TabControl).Controls(0).Controls.Count = 1 Then
                    DirectCast(CType(sender, DevComponents.DotNetBar.TabControl).Controls(0).Controls(0), BpControl).BpBar.PropertyControlRefresh()
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Starting a cell edit clears the grid selection, unless details are being shown.
    ''' </summary>
    Private Sub OnArrayGridBeginEdit(ByVal sender As Object, ByVal e As GridEditEventArgs) Handles ARRAY_ALL.BeginEdit
        If ShowDetails Then Exit Sub

        ClearSuperGridSelection(ARRAY_ALL)
    End Sub

    ''' <summary>
    ''' Ending an edit releases the edit lock and marks the device as changed. Checkbox editors only
    ''' update the save controls and the ASAP2 menu. Every other editor, including cells with no
    ''' editor type, goes through UpdateChangeFlagAndRefresh. The current record is then reloaded
    ''' before the grid state is restored.
    ''' </summary>
    Private Sub OnArrayGridCellEditEnded(ByVal sender As Object, ByVal e As GridEditEventArgs) Handles ARRAY_ALL.EndEdit

        If ShowDetails Then Exit Sub
        ReleaseSuperGridEditLock(ARRAY_ALL)
        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
        Dim Tabella As SuperGridControl = CType(sender, DevComponents.DotNetBar.SuperGrid.SuperGridControl)
        Dim RigaGriglia As DevComponents.DotNetBar.SuperGrid.GridRow = CType(Tabella.PrimaryGrid.Rows(e.GridCell.RowIndex), DevComponents.DotNetBar.SuperGrid.GridRow)
        If Not (RigaGriglia.Cells(e.GridCell.ColumnIndex).EditorType Is Nothing) Then
            If RigaGriglia.Cells(e.GridCell.ColumnIndex).EditorType.Name = "GridCheckBoxXEditControl" Then
                SetSaveControlsEnabled(DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag)
                UpdateAsap2MenuEnabled()
            Else
                UpdateChangeFlagAndRefresh()
            End If
        Else
            UpdateChangeFlagAndRefresh()
        End If

        LoadDataOfCurrentCalibrationArrayRecord()
        RestoreSuperGridState(ARRAY_ALL)
    End Sub

    ''' <summary>
    ''' Key presses are passed to the shared clipboard key handler for ARRAY_ALL.
    ''' </summary>
    Private Sub OnArrayGridKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ARRAY_ALL.KeyDown
        If ShowDetails Then Exit Sub

        HandleSuperGridClipboardKey(ARRAY_ALL, e)

    End Sub


    ''' <summary>
    ''' Unlike the other grid handlers, the header click does not check ShowDetails; it forwards the
    ''' column index.
    ''' </summary>
    Private Sub OnArrayGridColumnHeaderClick(ByVal sender As Object, ByVal e As GridColumnHeaderClickEventArgs) Handles ARRAY_ALL.ColumnHeaderClick
        ARRAY_ALL_ColumnHeaderMouseClick_Code(e.GridColumn.ColumnIndex)
    End Sub


#End Region


End Class
End Namespace
