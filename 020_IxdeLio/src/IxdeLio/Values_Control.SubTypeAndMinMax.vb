' Partial part of the Values_Control user control that keeps the ValuesBar editor in step with the
' calibration value row currently selected in Values_Navigator, and also holds the control's load,
' search, add, save and group-selection handlers. Every method reads that row through
' Values_Navigator.BindingSource.Current cast to DataRowView, so each one needs a current row to
' be selected before it runs. Four layout routines resolve the row's SubType, falling back to
' Prima when it is not in SubTypeIDList, and then set ValuesBar items and groups and the groups
' panel. ValidateAddressRange and CheckMinEditMaxEditColors only recolour items, while
' UpdateSubTypeDisplay and RicalcoloMinMax can also write back into the row.
Imports ECTDbClassLibrary.ECTDevice
Imports RemoteDeviceManagementInterface
Imports ECTSBSCLibrary
Imports LandaVik.StringModule
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Rendering
Imports DevComponents.DotNetBar.SuperGrid
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports ECTDbClassLibrary
Imports LandaVik.AssemblyGenericFunctionsModule
Imports IxneLor
Imports ZalreTra
Imports DeviceContext
Imports DeviceCalibration
Imports DeviceEditorControlRegistry

Namespace IxdeLio
Partial Public Class Values_Control
    Inherits UserControl

#Region "LOGICA_VISUALIZZAZIONE_CONTROLLI"


#End Region

    ''' <summary>
    ''' Marks item 1 red when the current row's byte span does not fit inside the address range of
    ''' the active designation, and gives it the disabled background colour otherwise. If no range
    ''' id matches NomeDesAttivo, the flag stays False and the item is not marked.
    ''' </summary>
    Private Sub ValidateAddressRange()
        Dim ERROR_OR_NOT As Boolean = False

        'Recupero parametri (id designazione attivo, indirizzo corrente, numero byte relativo indirizzo corrente)

        Dim listRanges As New List(Of Range_Type)
        ' The device fills listRanges. Each entry supplies an id and inclusive bounds partenza and
        ' arrivo, which the loop below compares against.
        ActiveDevice.CurrentDevice.CreaMappaIndirizziDescrittori(listRanges)
        For i = 0 To listRanges.Count - 1

            Dim current_range As Range_Type
            current_range = listRanges(i)

            ' Only the first range whose id equals the active designation name is checked. Any
            ' later range with the same id is ignored because of the Exit For further down.
            If current_range.id = ActiveDevice.CurrentDevice.NomeDesAttivo Then
                'Recupero indice iniziale e finale qui!!
                Dim NByteVarName As String = "NByte"
                Dim CurrentRow As DataRow = CType(Values_Navigator.BindingSource.Current, DataRowView).Row
                Dim CurrentAddress As String = CurrentRow("Address")
                Dim IndirizzoIniziale_corrente As Long
                Dim IndirizzoFinale_corrente As Long

                'Calc start addr
                Dim Ok As Boolean = False
                ' Address is parsed by the tolerant binary, hex or decimal parser. The Ok flag it
                ' returns is not consulted, so the parsed value is used whatever it reports.
                IndirizzoIniziale_corrente = CLng(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(CurrentAddress, Ok))
                IndirizzoFinale_corrente = IndirizzoIniziale_corrente

                'Calc final addr
                Dim CurrentNByte As String = CurrentRow(NByteVarName)
                Ok = False
                ' The end address is inclusive: start + NByte - 1. For example, Address 256 with
                ' NByte 4 gives an end of 259. Against a range 256..258 that sets the error, while
                ' a range 256..259 passes.
                IndirizzoFinale_corrente = IndirizzoFinale_corrente + CLng(LandaVik.StringModule.ValTollerante_BinEsaDecSeparatori(CurrentNByte, Ok)) - 1

                If (IndirizzoIniziale_corrente < current_range.partenza) Or (IndirizzoFinale_corrente > current_range.arrivo) Then
                    ERROR_OR_NOT = True
                End If

                ' Stop after the matching range so that only one range decides the result.
                Exit For
            End If
        Next

        If ERROR_OR_NOT = True Then
            ValuesBar.ChangeItem(1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, System.Drawing.Color.Red, Double.NaN, Double.NaN, Nothing)
        Else
            ValuesBar.ChangeItem(1, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, ValuesBar.DisabledControlBackColor, Double.NaN, Double.NaN, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Full layout for a row whose groups are editable. TIPO_SUBTIPO_VALORE must convert with CInt,
    ''' and the value 9 selects the branch that forces NByte and NByteSingleValue to zero. Groups 2
    ''' and 3 are switched off early and switched on again near the end, so their final state
    ''' depends only on the checks made in between.
    ''' </summary>
    Private Sub UpdateSubTypeDisplay(TIPO_SUBTIPO_VALORE As String)

        Dim CurrentSubType As CheckSum.SolteViaSumTypeId = CType(Values_Navigator.BindingSource.Current, DataRowView).Row("SubType")
        ' A SubType outside SubTypeIDList is shown as Prima here, but the row itself keeps its
        ' stored value. DisableGroupsAndResetSubType is the routine that writes the fallback back.
        If Not SubTypeIDList.Contains(CurrentSubType) Then
            CurrentSubType = CheckSum.SolteViaSumTypeId.Prima
        End If
        ValuesBar.ChangeItem(31, Nothing, GetDescrizioneSubTipoDaNumeroSubTipo(CurrentSubType), Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ' Item 8 receives IsSigned() and item 9 receives IsBitVariable(). The sixth argument of
        ' item 8 is the negation of IsBitVariable(), and the sixth argument of item 9 follows the
        ' device's ElfOriented flag.
        ValuesBar.ChangeItem(8, Nothing, IsSigned(), Nothing, Nothing, Not (IsBitVariable()), Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ValuesBar.ChangeItem(9, Nothing, IsBitVariable(), Nothing, Nothing, ActiveDevice.CurrentDevice.ElfOriented, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        GroupBoxGruppi.Enabled = True

        ValuesBar.ChangeGroup(2, Nothing, False, Nothing)
        ValuesBar.ChangeGroup(3, Nothing, False, Nothing)

        Select Case CInt(TIPO_SUBTIPO_VALORE)
            Case 9

                ValuesBar.ChangeItem(5, Nothing, "0", Nothing, False, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

                ' The row is written, and the device change flag raised and refreshed, only when
                ' at least one of the two byte counts is not already zero. Revisiting a row that
                ' is already zeroed therefore does not mark the device as changed again.
                If (CInt(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("NByte")) <> 0) Or (CInt(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("NByteSingleValue")) <> 0) Then

                    CType(Values_Navigator.BindingSource.Current, DataRowView).Row("NByte") = 0
                    CType(Values_Navigator.BindingSource.Current, DataRowView).Row("NByteSingleValue") = 0
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                    CalibrationImporter.UpdateChangeFlagAndRefresh()

                End If

                ValuesBar.ChangeItem(6, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ValuesBar.ChangeItem(4, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

            ' For every other value, item 5 shows the row's NByte. Items 6 and 4 get False in the
            ' sixth position, which is the opposite of the 9 branch.
            Case Else
                ValuesBar.ChangeItem(5, Nothing, CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("NByte")), Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ValuesBar.ChangeItem(6, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                ValuesBar.ChangeItem(4, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        End Select

        ' Item 33 turns red when FormatoCorretto rejects Var_Format, and returns to the enabled
        ' background colour when the format is accepted.
        If Not FormatoCorretto(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Format")) Then
            ValuesBar.ChangeItem(33, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Color.Red, Double.NaN, Double.NaN, Nothing)
        Else
            ValuesBar.ChangeItem(33, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, ValuesBar.EnabledControlBackColor, Double.NaN, Double.NaN, Nothing)
        End If


        ' The description column is chosen by the selected language, so the column read is "DescL"
        ' followed by that language value. An empty description marks item 16 red.
        If CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("DescL" & Generico.SharedVars.extern_Selected_Language)) = "" Then
            ValuesBar.ChangeItem(16, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Color.Red, Double.NaN, Double.NaN, Nothing)
        Else
            ValuesBar.ChangeItem(16, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, ValuesBar.EnabledControlBackColor, Double.NaN, Double.NaN, Nothing)

        End If

        'possibile che il valore impostato sia orfano
        ValuesBar.ChangeItem(20, Nothing, CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_ScalingID")), Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ' The error mark on item 20 goes through the ValuesBar obtained from
        ' ControlRegistry.GetValues(). It is set when the row's Var_ScalingID has no matching ID
        ' in CalibrationScalings.
        ControlRegistry.GetValues().ValuesBar.SetItemIsInError(20, ActiveDevice.CurrentDevice.CheckIfThereIsAnErrorBecauseIDDoesNotExist("CalibrationScalings", "ID", CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_ScalingID")))

        ' If the CalibrationValues table has no Var_RepresentationType column, group 2 is always
        ' enabled. If the column exists, group 2 is enabled only for the BitMask and ASCIIREPR
        ' representations.
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Columns.Contains("Var_RepresentationType") Then

            Select Case ActiveDevice.CurrentDevice.GetRepresentationIndex_WITHOUTPOTFLAG(CType(Values_Navigator.BindingSource.Current, DataRowView).Row, "Var_RepresentationType")
                Case ECTCalibrationRepresentationTypeId.BitMask, ECTCalibrationRepresentationTypeId.ASCIIREPR
                    ValuesBar.ChangeGroup(2, Nothing, True, Nothing)

                Case Else
                    ValuesBar.ChangeGroup(2, Nothing, False, Nothing)
            End Select
        Else
            ValuesBar.ChangeGroup(2, Nothing, True, Nothing)
        End If

        ValuesBar.ChangeGroup(3, Nothing, True, Nothing)

        ' Shows the groups layout, clears any unavailable icon set by the disable routines, and
        ' makes sure Panel2 of the main split is expanded.
        Values_GroupsLayOut.Visible = True
        GruppiPanel.BackgroundImage = Nothing
        GroupBoxGruppi.Enabled = True
        LayOut_Main_Split.Panel2Collapsed = False

    End Sub

    ''' <summary>
    ''' Layout for a row whose groups stay visible but whose type items are restricted. Items 8, 9,
    ''' 6 and 4 get False and item 5 gets True in the sixth position. At the end group 2 stays off
    ''' and group 3 is on.
    ''' </summary>
    Private Sub ApplySubTypeLayout()

        Dim CurrentSubType As CheckSum.SolteViaSumTypeId = CType(Values_Navigator.BindingSource.Current, DataRowView).Row("SubType")
        If Not SubTypeIDList.Contains(CurrentSubType) Then
            CurrentSubType = CheckSum.SolteViaSumTypeId.Prima
        End If
        ValuesBar.ChangeItem(31, Nothing, GetDescrizioneSubTipoDaNumeroSubTipo(CurrentSubType), Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        GroupBoxGruppi.Enabled = True

        ValuesBar.ChangeGroup(2, Nothing, False, Nothing)
        ValuesBar.ChangeGroup(3, Nothing, False, Nothing)

        ValuesBar.ChangeItem(8, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ValuesBar.ChangeItem(9, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ValuesBar.ChangeItem(6, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ValuesBar.ChangeItem(4, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ValuesBar.ChangeItem(5, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        ' Item 20 shows the scaling ID with False in the sixth position, but it is still flagged
        ' in error when that ID is missing from CalibrationScalings.
        ValuesBar.ChangeItem(20, Nothing, CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_ScalingID")), Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ControlRegistry.GetValues().ValuesBar.SetItemIsInError(20, ActiveDevice.CurrentDevice.CheckIfThereIsAnErrorBecauseIDDoesNotExist("CalibrationScalings", "ID", CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_ScalingID")))

        ValuesBar.ChangeGroup(2, Nothing, False, Nothing)
        ValuesBar.ChangeGroup(3, Nothing, True, Nothing)

        Values_GroupsLayOut.Visible = True
        GruppiPanel.BackgroundImage = Nothing
        GroupBoxGruppi.Enabled = True
        LayOut_Main_Split.Panel2Collapsed = False

    End Sub

    ''' <summary>
    ''' Layout that hides and disables the groups panel and leaves both groups 2 and 3 off. Like
    ''' ApplySubTypeLayout, it does not change the stored SubType.
    ''' </summary>
    Private Sub DisableGroupsLayout()

        Dim CurrentSubType As CheckSum.SolteViaSumTypeId = CType(Values_Navigator.BindingSource.Current, DataRowView).Row("SubType")
        If Not SubTypeIDList.Contains(CurrentSubType) Then
            CurrentSubType = CheckSum.SolteViaSumTypeId.Prima
        End If
        ValuesBar.ChangeItem(31, Nothing, GetDescrizioneSubTipoDaNumeroSubTipo(CurrentSubType), Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        ' Only this routine sets the item 30 tooltip, using the "NAMEANDDATEFIELD_CONVENTION"
        ' entry of the database menu text under "ToolTip".
        ValuesBar.ChangeItem(30, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "NAMEANDDATEFIELD_CONVENTION", New String() {}))

        ' The unavailable icon replaces the panel background. UpdateSubTypeDisplay and
        ' ApplySubTypeLayout clear it again when the groups become usable.
        Values_GroupsLayOut.Visible = False
        GruppiPanel.BackgroundImage = My.Resources.unavailable_icon20x20
        GroupBoxGruppi.Enabled = False

        ValuesBar.ChangeGroup(2, Nothing, False, Nothing)
        ValuesBar.ChangeGroup(3, Nothing, False, Nothing)

        ValuesBar.ChangeItem(8, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ValuesBar.ChangeItem(9, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ValuesBar.ChangeItem(6, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ValuesBar.ChangeItem(4, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ValuesBar.ChangeItem(5, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        ValuesBar.ChangeItem(20, Nothing, CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_ScalingID")), Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ControlRegistry.GetValues().ValuesBar.SetItemIsInError(20, ActiveDevice.CurrentDevice.CheckIfThereIsAnErrorBecauseIDDoesNotExist("CalibrationScalings", "ID", CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_ScalingID")))

        ValuesBar.ChangeGroup(2, Nothing, False, Nothing)
        ValuesBar.ChangeGroup(3, Nothing, False, Nothing)

        GroupBoxGruppi.Enabled = False

        Values_GroupsLayOut.Visible = False

    End Sub

    ''' <summary>
    ''' Same panel and group state as DisableGroupsLayout, but it repairs the row's SubType and
    ''' passes True as the sixth argument of item 31. It does not touch the item 30 tooltip.
    ''' </summary>
    Private Sub DisableGroupsAndResetSubType()

        Dim CurrentSubType As CheckSum.SolteViaSumTypeId = CType(Values_Navigator.BindingSource.Current, DataRowView).Row("SubType")
        If Not SubTypeIDList.Contains(CurrentSubType) Then
            CurrentSubType = CheckSum.SolteViaSumTypeId.Prima
            ' Unlike the other layout routines, the Prima fallback is written into the row, so the
            ' stored SubType then matches what item 31 shows.
            CType(Values_Navigator.BindingSource.Current, DataRowView).Row("SubType") = CurrentSubType
        End If
        ValuesBar.ChangeItem(31, Nothing, GetDescrizioneSubTipoDaNumeroSubTipo(CurrentSubType), Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        Values_GroupsLayOut.Visible = False
        GruppiPanel.BackgroundImage = My.Resources.unavailable_icon20x20
        GroupBoxGruppi.Enabled = False

        ValuesBar.ChangeGroup(2, Nothing, False, Nothing)
        ValuesBar.ChangeGroup(3, Nothing, False, Nothing)

        ValuesBar.ChangeItem(8, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ValuesBar.ChangeItem(9, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ValuesBar.ChangeItem(6, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ValuesBar.ChangeItem(4, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ValuesBar.ChangeItem(5, Nothing, Nothing, Nothing, Nothing, True, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)

        ValuesBar.ChangeItem(20, Nothing, CStr(CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_ScalingID")), Nothing, Nothing, False, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
        ControlRegistry.GetValues().ValuesBar.SetItemIsInError(20, ActiveDevice.CurrentDevice.CheckIfThereIsAnErrorBecauseIDDoesNotExist("CalibrationScalings", "ID", CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_ScalingID")))

        ValuesBar.ChangeGroup(2, Nothing, False, Nothing)
        ValuesBar.ChangeGroup(3, Nothing, False, Nothing)

        GroupBoxGruppi.Enabled = False

        Values_GroupsLayOut.Visible = False

    End Sub

#Region "Eventi"
    ''' <summary>
    ''' Runs once when the control loads. It sets the localized tooltips, prepares the calibration
    ''' view, locks grid sorting and enables groups 6 and 7 only when CalibrationValues has rows.
    ''' </summary>
    Private Sub OnControlLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        cerca.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT35", Nothing)
        Filterlabel.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "FILTER", Nothing)

        ' The bulk-update flag is cleared before InitializeCalibrationView runs, so that the
        ' initialization starts from the non-bulk state.
        _isBulkUpdating = False
        CalibrationImporter.InitializeCalibrationView()

        ' Setting ColumnSortMode.None on every SuperGrid column prevents the user from reordering
        ' rows by clicking a header.
        For Each Column As GridColumn In VALUES_ALL.PrimaryGrid.Columns
            Column.ColumnSortMode = ColumnSortMode.None
        Next

        ' With an empty CalibrationValues table, both groups start disabled.
        ValuesBar.ChangeGroup(7, Nothing, ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Rows.Count > 0, Nothing)
        ValuesBar.ChangeGroup(6, Nothing, ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Rows.Count > 0, Nothing)
    End Sub

    ''' <summary>
    ''' Pressing Enter in the search box asks CalibrationImporter to move Values_Navigator to a row
    ''' that matches the typed text. Other keys are ignored.
    ''' </summary>
    Private Sub OnSearchKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RICERCATO_Value.KeyDown
        If e.KeyCode = Keys.Enter Then
            CalibrationImporter.NavigateToMatchingRow(RICERCATO_Value.Text, Values_Navigator)
        End If
    End Sub
    ''' <summary>
    ''' The grid is saved before the current record is reloaded, so the reload reads the values as
    ''' they stand after the save.
    ''' </summary>
    Private Sub Values_pulsante_eredita_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Values_pulsante_eredita.Click
        CalibrationImporter.SaveSuperGrid("CalibrationValues", VALUES_ALL)

        'modifica valori
        LoadDataOfCurrentCalibrationValueRecord()


    End Sub
    ''' <summary>
    ''' Adds a new item to the CalibrationValues table through CalibrationImporter.
    ''' </summary>
    Private Sub Values_Pulsante_Aggiungi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Values_Pulsante_Aggiungi.Click

        CalibrationImporter.AddCalibrationItem("CalibrationValues")

    End Sub
#End Region

#Region "RICALCOLO_FILTRO"

    ''' <summary>
    ''' Applies only to bit variables or rows that use a formula. For those rows Var_Min and Var_Max
    ''' are overwritten with Var_MinEdit and Var_MaxEdit. For example, Min 0 with MinEdit 10 makes
    ''' Min become 10.
    ''' </summary>
    Sub RicalcoloMinMax()

        If IsBitVariable() Or CurrentRecordUsesFormula() Then

            Dim OldMin As Double = CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Min")
            Dim OldMax As Double = CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Max")


            Dim OldMinEdit As Double = CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_MinEdit")
            Dim OldMaxEdit As Double = CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_MaxEdit")

            ' Each field is assigned only when the two values differ, so a row whose limits
            ' already agree is left untouched.
            If OldMin <> OldMinEdit Then
                CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Min") = OldMinEdit
            End If


            If OldMax <> OldMaxEdit Then
                CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Max") = OldMaxEdit
            End If

        End If


    End Sub

    ''' <summary>
    ''' Colours item 22 (MinEdit) and item 25 (MaxEdit) red when their values are inconsistent. It
    ''' only changes colours and never writes to the row.
    ''' </summary>
    Public Sub CheckMinEditMaxEditColors()

        Dim OldMin As Double = CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Min")
        Dim OldMax As Double = CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_Max")
        Dim OldMinEdit As Double = CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_MinEdit")
        Dim OldMaxEdit As Double = CType(Values_Navigator.BindingSource.Current, DataRowView).Row("Var_MaxEdit")

        Dim MinEditError As Boolean = False
        Dim MaxEditError As Boolean = False

        ' Without a formula, both edit limits must lie inside [Var_Min, Var_Max]. For example,
        ' with Min 0 and Max 100, a MinEdit of -5 marks item 22. With a formula, that same -5
        ' would not be flagged.
        If Not CurrentRecordUsesFormula() Then
            If OldMinEdit < OldMin Then MinEditError = True
            If OldMinEdit > OldMax Then MinEditError = True

            If OldMaxEdit < OldMin Then MaxEditError = True
            If OldMaxEdit > OldMax Then MaxEditError = True
        End If

        'anche se usa una formula l'incongruenza fra MinEdit e MaxEdit resta comunque un errore.
        If OldMinEdit > OldMaxEdit Then
            MinEditError = True
            MaxEditError = True
        End If

        ' With Min 0, Max 100, MinEdit 50 and MaxEdit 40, both values lie inside the range, but
        ' MinEdit > MaxEdit, so both items turn red.
        If MinEditError Then
            ValuesBar.ChangeItem(22, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Color.Red, Double.NaN, Double.NaN, Nothing)
        Else
            ValuesBar.ChangeItem(22, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, ValuesBar.EnabledControlBackColor, Double.NaN, Double.NaN, Nothing)
        End If
        If MaxEditError Then
            ValuesBar.ChangeItem(25, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Color.Red, Double.NaN, Double.NaN, Nothing)
        Else
            ValuesBar.ChangeItem(25, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, ValuesBar.EnabledControlBackColor, Double.NaN, Double.NaN, Nothing)
        End If

    End Sub

#End Region
#Region "checkBoxManagement"

    ''' <summary>
    ''' The button that removes a group link is enabled only while at least one linked group row is
    ''' selected.
    ''' </summary>
    Private Sub UpdateRemoveLinkButton(sender As Object, e As EventArgs) Handles Values_Groups.SelectionChanged
        VALUES_eliminaLinkAGruppo.Enabled = Values_Groups.SelectedRows.Count > 0
    End Sub


    ''' <summary>
    ''' The button that adds a group link is enabled only while at least one available group row is
    ''' selected.
    ''' </summary>
    Private Sub VALUES_AvailableGroups_SelectionChanged(sender As Object, e As EventArgs) Handles VALUES_AvailableGroups.SelectionChanged
        VALUES_AggiungiLinkAGruppo.Enabled = VALUES_AvailableGroups.SelectedRows.Count > 0
    End Sub



#End Region

End Class
End Namespace
