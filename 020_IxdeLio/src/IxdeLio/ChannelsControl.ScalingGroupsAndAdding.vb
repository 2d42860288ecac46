' Edits channel records in a device editor: it jumps to a channel's scaling, converts a typed
' default value between engineering and raw form, recomputes logger channel sizes, links and
' unlinks groups, resets graph limits to channel limits, gates the delete button and appends blank
' channels. Most actions work on the channels BindingSource through ControlRegistry and
' CalibrationImporter. Data-changing actions clear the CHANNELS_ALL selection first and call
' RestoreSuperGridState afterwards. Bulk changes hide the grid while they run. They also raise
' EditorFlagFillingControls or EditorFlagUpdatingRows so that handlers which check these flags,
' such as ConvertAndDisplayValue, return early meanwhile.
Imports BRISATIXDbClassLibrary
Imports DevComponents.DotNetBar.SuperGrid
Imports GallaNor
Imports LandaVik
Imports DeviceEditorControlRegistry
Imports DeviceCalibration
Imports EcuDeviceSync
Imports DeviceEditorHost
Imports DeviceContext
Imports ElfSymbolValidation

Namespace IxdeLio
Partial Public Class ChannelsControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Runs only while EditorFlagChannelsBound is True. It switches to the scalings tab and scans
    ''' the scalings BindingSource from the top, comparing each row's ID as a string with the
    ''' scaling ID computed for the current channel. The first match becomes the current position;
    ''' with no match or no current channel the position is left as it was.
    ''' </summary>
    Public Sub Edit_Scaling_Code()

        If ControlRegistry.EditorFlagChannelsBound Then

            Dim Project_channel As DataRow       'canale selezionato Project file side
            Dim work_String As String
            Dim Counter As Integer

            Project_channel = CalibrationImporter.GetCurrentChannelRow()
            If (Project_channel IsNot Nothing) Then

                ' va alla tabella Scaling e qui posiziona lo scaling associato 
                '--------------------------------------------------------------
                EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageScalings")
                ' Passed unchanged as the second argument of GetScalingId, which is called again
                ' on every loop pass.
                work_String = "Channel_"
                For Counter = 0 To ControlRegistry.GetScalings().ScalingsNavigator.BindingSource.Count - 1
                    Dim Project_Scaling_Data As DataRow

                    Project_Scaling_Data = CType(ControlRegistry.GetScalings().ScalingsNavigator.BindingSource.List(Counter), DataRowView).Row
                    If CStr(Project_Scaling_Data.Item("ID")) = CalibrationImporter.GetScalingId(Project_channel, work_String) Then
                        ControlRegistry.GetScalings().ScalingsNavigator.BindingSource.Position = Counter
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' riga1 is both input and output: it comes in as the typed engineering value and goes back as
    ''' that value after a round trip through the scaling, so the caller sees the value as it will
    ''' actually be stored. CanDatiDefault receives the intermediate form. COLORBCK turns red on
    ''' overflow or on any exception. COLORIsoFT is only written on the integer path. Nothing
    ''' happens while EditorFlagFillingControls is set.
    ''' </summary>
    Private Sub ConvertAndDisplayValue(ByRef riga1 As String, ByRef COLORIsoFT As Color, ByRef COLORBCK As Color)

        Dim Project_channel As DataRow       'canale selezionato Project file side
        Dim i As Integer
        Dim numeric As GallaNor.ScaleConverter

        Dim SysElabBoolFlag As Boolean
        Dim Codice As ULong

        Dim valFloatMedio1 As Single
        Dim valFloatMedioSCALED1 As Single
        Dim valFloatMedio As Double
        Dim valFloatMedioSCALED As Double
        Dim OverFlowFlag As Boolean
        Dim t_output As String

        If Not ControlRegistry.EditorFlagFillingControls Then
            Project_channel = CalibrationImporter.GetCurrentChannelRow()

            If (Project_channel IsNot Nothing) Then

                ' The channel's byte size picks the conversion: 4 or 8 for float channels, or it
                ' is passed as the width to the integer conversions.
                i = CInt(Project_channel("NByte"))

                Try
                    ' Gains and offsets come from the four text boxes through Val, so empty or
                    ' non-numeric text counts as 0. The remaining arguments are fixed constants.
                    numeric = New GallaNor.ScaleConverter(Val(CanDatiG1.Text), _
                                                                     Val(CanDatiO1.Text), _
                                                                     Val(CanDatiG2.Text), _
                                                                     Val(CanDatiO2.Text), _
                                                                    1.0, _
                                                                    0.0, _
                                                                    1, _
                                                                    0, 0, 0, _
                                                                    0)

                    If CalibrationImporter.IsCurrentChannelFloat() Then
                        ' Float channels of any other size leave riga1 and CanDatiDefault
                        ' unchanged. OverFlowFlag then stays False, so the background is reset to
                        ' normal.
                        If i = 4 Then
                            ' The typed value is taken back to the original value, which is shown
                            ' in CanDatiDefault. That value is then scaled again for riga1, so
                            ' riga1 shows what the stored value will read as.
                            valFloatMedio1 = numeric.IngToIng_Scaled_to_Orig_X_Single(CSng(Val(riga1)), OverFlowFlag)
                            valFloatMedioSCALED1 = numeric.IngOrigToScaledIng_X_Single(valFloatMedio1)
                            CanDatiDefault.Text = NUM_to_STRINGA_decimali_significativi(valFloatMedio1, 10S, ".")
                            riga1 = NUM_to_STRINGA_decimali_significativi(valFloatMedioSCALED1, 10S, ".")
                        ElseIf i = 8 Then
                            valFloatMedio = numeric.IngToIng_Scaled_to_Orig_X_Double(Val(riga1), OverFlowFlag)
                            valFloatMedioSCALED = numeric.IngOrigToScaledIng_X_Double(valFloatMedio)
                            CanDatiDefault.Text = NUM_to_STRINGA_decimali_significativi(valFloatMedio, 10S, ".")
                            riga1 = NUM_to_STRINGA_decimali_significativi(valFloatMedioSCALED, 10S, ".")
                        End If
                        If OverFlowFlag Then
                            COLORBCK = System.Drawing.Color.Red
                        Else
                            COLORBCK = CanDatiDefault.BackColor
                        End If
                    Else
                        ' Usa lo scaling nuovo 
                        '---------------------
                        SysElabBoolFlag = CalibrationImporter.IsCurrentTypeOne()
                        ' Converts the engineering value into an unsigned raw code of i bytes.
                        ' Overflow of that range is reported through OverFlowFlag rather than by
                        ' an exception.
                        Codice = numeric.Ingtobin_X(Val(riga1), i, SysElabBoolFlag, OverFlowFlag)

                        t_output = Trim(CStr(Codice))

                        CanDatiDefault.Text = t_output

                        COLORIsoFT = CanDatiDefault.ForeColor

                        ' Decodes the raw code back to engineering units, so riga1 reflects any
                        ' rounding caused by the integer code.
                        Dim ValFloat As Double = numeric.BintoingDouble_X(Codice, i, SysElabBoolFlag)

                        riga1 = NUM_to_STRINGA_decimali_significativi(ValFloat, 10S, ".")

                        If OverFlowFlag Then
                            COLORBCK = System.Drawing.Color.Red
                        Else
                            COLORBCK = CanDatiDefault.BackColor
                        End If

                    End If
                Catch ex As Exception
                    ' Any failure in conversion or formatting is logged and marked red. riga1 and
                    ' CanDatiDefault keep whatever had been assigned before the failure.
                    SuperDebugPrintError(ex.Message)
                    COLORBCK = System.Drawing.Color.Red
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Recomputes logger channel sizes with the grid hidden, then restores the previously visible
    ''' row index. If the list has shrunk, it clamps to the last row: saved row 7 with 5 rows left
    ''' gives position 4. With an empty list the position is left alone.
    ''' </summary>
    Private Sub ChannelsNavigator_TSSizeChecker_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChannelsNavigator_TSSizeChecker.Click

        Dim CurrRow As Integer
        CurrRow = CalibrationImporter.GetVisibleRowIndex()

        CalibrationImporter.ClearGridSelection(CHANNELS_ALL)

        ControlRegistry.GetChannels().Visible = False

        DeviceChannelSync.UpdateLoggerChannelSizes()

        ' Riseleziona il records a cui era il currentbindingmanagerBase 
        '-------------------------------------------------------
        If CurrRow < ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Count Then
            ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Position = CurrRow
        Else
            If ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Count > 0 Then
                ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Position = ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Count - 1
            End If
        End If
        CalibrationImporter.UpdateChangeFlagAndRefresh()
        CalibrationImporter.RestoreSuperGridState(CHANNELS_ALL)
        ControlRegistry.GetChannels().Visible = True
    End Sub

    ''' <summary>
    ''' Adds the single selected available group to the current channel. It does nothing with no
    ''' channels, or unless exactly one available group row is selected. A group whose ID string
    ''' already appears in CHANNELS_Groups is not added again.
    ''' </summary>
    Private Sub LinkAvailableGroup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHANNELS_AggiungiLinkAGruppo.Click
        Dim ID_Group As String
        Dim linefound As Boolean

        If Not ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Count > 0 Then
            Exit Sub
        End If


        If CHANNELS_AvailableGroups.Rows.Count <= 0 Then
            Exit Sub
        End If
        If CHANNELS_AvailableGroups.SelectedRows.Count <> 1 Then
            Exit Sub
        End If

        linefound = False

        ID_Group = CStr(CHANNELS_AvailableGroups.SelectedRows(0).Cells("ID").Value)
        Dim ii As Integer
        For ii = 0 To CHANNELS_Groups.Rows.Count - 1
            If CStr(CHANNELS_Groups.Rows(ii).Cells("ID").Value) = ID_Group Then
                linefound = True
                Exit For
            End If
        Next

        If Not linefound Then
            CalibrationImporter.ClearGridSelection(CHANNELS_ALL)
            ' The third argument is the group ID to add and the fourth the ID to remove; an empty
            ' string leaves that side unused.
            CalibrationImporter.UpdateGroupIdFromGrid(ChannelsNavigator, CHANNELS_Groups, ID_Group, "")

            ' Unlinking stays possible only while some group row is selected after the update.
            CHANNELS_eliminaLinkAGruppo.Enabled = CHANNELS_Groups.SelectedRows.Count > 0
            CalibrationImporter.RestoreSuperGridState(CHANNELS_ALL)
        End If
    End Sub

    ''' <summary>
    ''' Removes the group whose row holds the first selected cell of CHANNELS_Groups, passing its ID
    ''' as the ID to remove and an empty string as the ID to add.
    ''' </summary>
    Private Sub UnlinkSelectedGroup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHANNELS_eliminaLinkAGruppo.Click
        If ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Count > 0 Then
            If CHANNELS_Groups.Rows.Count > 0 Then
                If CHANNELS_Groups.SelectedCells.Count > 0 Then
                    CalibrationImporter.ClearGridSelection(CHANNELS_ALL)
                    CalibrationImporter.UpdateGroupIdFromGrid(ChannelsNavigator, CHANNELS_Groups, "", CStr(CHANNELS_Groups.Rows(CHANNELS_Groups.SelectedCells(0).RowIndex).Cells("ID").Value))
                    CHANNELS_eliminaLinkAGruppo.Enabled = CHANNELS_Groups.SelectedRows.Count > 0
                    CalibrationImporter.RestoreSuperGridState(CHANNELS_ALL)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Resets MinGraph and MaxGraph to Min and Max on the selected channels. Rows are gathered from
    ''' both selected cells and selected rows; CollectModifiedRow skips duplicates, so a row picked
    ''' both ways counts once. With nothing to change, message 151 is shown. Otherwise message 150
    ''' asks Yes/No with No as the default.
    ''' </summary>
    Public Sub RiscalaAlMassimoCanali_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim GruppoMessaggio() As String = {""}
        Dim userOK As Boolean
        Dim record As DataRow

        CalibrationImporter.ClearGridSelection(CHANNELS_ALL)
        Dim cliccati_senza_scaling As String = ""

        Dim SelectedList As Generic.List(Of DataRow) = New Generic.List(Of DataRow)
        For Each selcell As GridCell In CHANNELS_ALL.PrimaryGrid.SelectedCells
            record = CType(selcell.GridRow.DataItem, DataRowView).Row
            CollectModifiedRow(record, SelectedList, cliccati_senza_scaling)
        Next
        For Each selrow As GridRow In CHANNELS_ALL.PrimaryGrid.SelectedRows
            record = CType(selrow.DataItem, DataRowView).Row
            CollectModifiedRow(record, SelectedList, cliccati_senza_scaling)
        Next

        cliccati_senza_scaling = cliccati_senza_scaling & vbCrLf

        If SelectedList.Count = 0 Then
            CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 151S, GruppoMessaggio)
        Else

            ' The message gets a single argument, the number of rows to change; three rows gives
            ' "3".
            GruppoMessaggio = New String(0) {}

            GruppoMessaggio(0) = CStr(SelectedList.Count)


            userOK = CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 150S, GruppoMessaggio) = MsgBoxResult.Yes
            If userOK Then
                ' FillingControls is raised while rows are edited so flag-checking handlers stay
                ' idle, and its previous value is restored afterwards.
                Dim RezSavContextGraph As Boolean = CalibrationImporter.ExchangeFillingControlsFlag(True)
                CHANNELS_ALL.Visible = False
                CHANNELS_ALL.Refresh()
                Dim DoneFlg As Boolean = False
                Dim Riga As DataRow
                For Each Riga In SelectedList
                    ' Each limit is copied only when it differs, so DoneFlg and the change flag
                    ' are set only if at least one value actually changed.
                    If MathModule.DoubleNonNull(Riga, "MinGraph") <> MathModule.DoubleNonNull(Riga, "Min") Then
                        Riga.Item("MinGraph") = Riga.Item("Min")
                        DoneFlg = True
                    End If
                    If MathModule.DoubleNonNull(Riga, "MaxGraph") <> MathModule.DoubleNonNull(Riga, "Max") Then
                        Riga.Item("MaxGraph") = Riga.Item("Max")
                        DoneFlg = True
                    End If
                Next

                If DoneFlg Then
                    CalibrationImporter.DoNothing()
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True ' need to have a change 
                    CalibrationImporter.UpdateChangeFlagAndRefresh()
                End If

                CalibrationImporter.ExchangeFillingControlsFlag(RezSavContextGraph)
                CHANNELS_ALL.Visible = True
                CalibrationImporter.RestoreSuperGridState(CHANNELS_ALL)
                ' Reloads the detail controls so they show the new graph limits of the current
                ' channel.
                CalibrationImporter.LoadChannelDetails()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds a row only if it is not already in the list and its graph range differs from Min/Max.
    ''' The second-lowest byte of Type must be 0 or 1, and ELFVarType must not be 3. Example: Type
    ''' 291 (0x123) gives 291 \ 256 = 1, then 1 And 255 = 1, then 256, which matches. Type 547
    ''' (0x223) gives 512 and is excluded. The row's FactoryName is appended to the text argument.
    ''' </summary>
    Private Shared Sub CollectModifiedRow(e As DataRow, ByRef selezionati As Generic.List(Of DataRow), ByRef senzascaling_clicked As String)
        Dim alternate As Boolean
        If Not selezionati.Contains(e) Then
            Select Case ((CInt(e.Item("Type")) \ 256) And 255) * 256
                Case 0, 256
                    If CByte(e("ELFVarType")) <> 3 Then
                        alternate = (MathModule.DoubleNonNull(e, "MinGraph") <> MathModule.DoubleNonNull(e, "Min")) Or _
                                    (MathModule.DoubleNonNull(e, "MaxGraph") <> MathModule.DoubleNonNull(e, "Max"))
                        If alternate Then
                            selezionati.Add(e)
                            senzascaling_clicked = senzascaling_clicked & StringaNonNull(e, "FactoryName")
                        End If
                    End If
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Delete stays disabled when there are no channels. On non-ELF-oriented devices only the last
    ''' row can be deleted: with 10 rows, index 9 enables the button and index 8 disables it.
    ''' ELF-oriented devices allow deleting any row.
    ''' </summary>
    Private Sub UpdateDeleteButtonState(ByVal CurrentRowIndexDvG As Integer)
        ' This routine manages the enabled state of the deleteRecord button 

        If Not ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Count > 0 Then
            ControlRegistry.GetChannels().ChannelsNavigator_DeleteItem.Enabled = False
            Exit Sub
        End If

        If Not ActiveDevice.CurrentDevice.ElfOriented Then

            If Not CurrentRowIndexDvG = ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Count - 1 Then
                ControlRegistry.GetChannels().ChannelsNavigator_DeleteItem.Enabled = False
            Else
                ControlRegistry.GetChannels().ChannelsNavigator_DeleteItem.Enabled = True
            End If
        Else
            ControlRegistry.GetChannels().ChannelsNavigator_DeleteItem.Enabled = True
        End If

    End Sub

    Private Sub AddChannels()
        ' EditorFlagUpdatingRows stays True while channels are being added and is cleared both on cancel and
        ' at the end.
        ControlRegistry.EditorFlagUpdatingRows = True
        CalibrationImporter.ClearGridSelection(CHANNELS_ALL)

        Dim errorcon As Integer
        Dim CHANNELSrowselectedcount As Integer
        Dim newrowcon As Integer
        Dim recordnumbers As String
        Dim dommystcmd As Boolean = False
        Do
            Dim GruppoMessaggio(-1) As String
            ' The input box accepts digits only and defaults to "1". dommystcmd comes back True
            ' when the prompt is cancelled.
            recordnumbers = IxdeLioSharedFunctionsModule.Filtered_Gestione_InputBox(Generico.SharedVars, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, 1S, GruppoMessaggio, "1", "0123456789", dommystcmd, False)

            If dommystcmd Then
                ControlRegistry.EditorFlagUpdatingRows = False
                Exit Sub
            End If
        Loop While Val(recordnumbers) = 0 Or Val(recordnumbers) > 100

        Dim nrecordtoduplicate As Integer = 0
        If Not Integer.TryParse(recordnumbers, nrecordtoduplicate) Then
            Exit Sub
        End If

        ControlRegistry.GetChannels().Visible = False

        ' errorcon is the old row count, which is also the index of the first new row; newrowcon
        ' is the index of the last new row. With 5 rows and 3 added, these are 5 and 7, so grid
        ' rows 5 to 7 get selected. This relies on the new rows appearing at the end of the grid
        ' in order.
        errorcon = ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Count
        newrowcon = ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Count + nrecordtoduplicate - 1
        _addingChannels = True

        For CHANNELSrowselectedcount = 1 To nrecordtoduplicate
            Dim filteredrowfound_index As Integer = CalibrationData.CalibrationRowHelper.AddChannelRow(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels"), "", "", "", "", "", 1, 1, "", "", 0, 0.0, "", 0, 1, False, 0, True, "", False, False, False, False)
        Next CHANNELSrowselectedcount

        ' True only when rows existed before the additions. The first on-screen cell of each new
        ' row is then selected so that InheritChannelFields works on them. A list that was empty
        ' gets plain blank rows.
        If ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.List.Count - nrecordtoduplicate > 0 Then
            CHANNELS_ALL.PrimaryGrid.ClearSelectedCells()
            CHANNELS_ALL.PrimaryGrid.ClearSelectedRows()

            For newrowcon = errorcon To newrowcon
                CType(CHANNELS_ALL.PrimaryGrid.Rows(newrowcon), GridRow).Cells(CHANNELS_ALL.PrimaryGrid.FirstOnScreenColumn.ColumnIndex).IsSelected = True
            Next newrowcon
            InheritChannelFields()
        End If

        Dim oldflag As Boolean = CalibrationImporter.ExchangeFillingControlsFlag(True)
        ' Committing the new rows with FillingControls raised keeps flag-checking handlers idle
        ' during AcceptChanges.
        ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").AcceptChanges()
        CalibrationImporter.ExchangeFillingControlsFlag(oldflag)
        ' Refreshes dependent data, marks the device as changed and validates the "Channels" table
        ' against the ELF before the grid is shown again.
        ActiveDevice.CurrentDevice.CreaMappaITS()
        CalibrationImporter.RefreshChannelsGroups()
        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True ' need to have a change 

        Dim LinkGarantedFlag As Boolean = False
        ElfValidationWorkflow.ValidateActiveElf(True, "Channels", LinkGarantedFlag)

        CalibrationImporter.UpdateChangeFlagAndRefresh()
        ControlRegistry.GetChannels().Visible = True

        ControlRegistry.EditorFlagUpdatingRows = False
    End Sub

End Class
End Namespace
