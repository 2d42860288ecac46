' Handles user input in the channel editor. It takes edits from the channel property bar, the
' navigator buttons, the search box, and the scale and default-value text boxes, and writes each
' into the current channel DataRow returned by CalibrationImporter.GetCurrentChannelRow. Most
' write paths run in the same order: clear the error highlight on CHANNELS_ALL, change the row,
' set LogicallyDeclaredChangeFlag, call UpdateChangeFlagAndRefresh, then RestoreSuperGridState.
' Numeric entries for scaled fields first pass through ConvertScaledValue, which uses the gains
' and offsets typed in the CanDatiG1/O1/G2/O2 boxes. Most handlers that react to typing do nothing
' while EditorFlagFillingControls is set.
Namespace IxdeLio
Partial Public Class ChannelsControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Intercetta gli eventi innescati selezionando una voce nella barra 
    ''' delle Proprietà dei Channels.
    ''' Assegna/propaga il o i valori indicati alle colonne associate della riga del canale corrente
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub HandlePropertyControlEvent(ByVal sender As Object, ByVal e As System.EventArgs)
        ' These locals are passed to GetLatestEventAttributes and only read afterwards, so the
        ' rest of the method works on whatever that call leaves in them for the latest
        ' property-bar event.
        Dim S As Integer = 0
        Dim propertyGroup_E As ValnoTix.Types.propertyGroup = Nothing
        Dim associatedRow As Integer = 0
        Dim propertyItem_E As ValnoTix.Types.propertyItem = Nothing
        Dim commandName As String = ""
        Dim commandEvent As String = ""
        Dim newValue As Object = Nothing
        With CType(sender, ValnoTix.PropertyControl)
            .GetLatestEventAttributes(S, propertyGroup_E, associatedRow, propertyItem_E, commandName, commandEvent, newValue)
        End With
        ' Default colour and weight handed to every SaveTextValue call in this method.
        Dim propertyItemForeColor As Color = SystemColors.WindowText
        Dim propertyItemFontBold As Boolean = False
        Dim aTmpRow As DataRow = DeviceCalibration.CalibrationImporter.GetCurrentChannelRow()
        ' Every branch below reads or edits the current channel row, so the event is dropped when
        ' no channel is current.
        If aTmpRow Is Nothing Then Exit Sub
        ' When associatedRow is 53 the event is never treated as a property edit: only a Button
        ' Click refreshes the channel bar, and every other command returns here, skipping the
        ' saves, the recalculation block and LoadChannelDetails.
        If associatedRow = 53 Then
            If commandName = "Button" Then
                If commandEvent = "Click" Then
                    Call EcuDeviceSync.DeviceChannelSync.RefreshChannelBar()
                End If
            End If
            Exit Sub
        End If
        ' Items with an empty name or that are disabled are ignored entirely, including the final
        ' LoadChannelDetails.
        If propertyItem_E.Name <> "" And propertyItem_E.Enabled Then
            ' Dispatch goes by item type, then item name, then command name and event; a
            ' combination not listed changes no column but still reaches the recalculation block
            ' and LoadChannelDetails.
            Select Case propertyItem_E.PropertyItemType
                Case ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.Button
                    Select Case propertyItem_E.Name
                        Case "Channel_ScalingID"
                            Select Case commandName
                                Case "EditCommand"
                                    Select Case commandEvent
                                        Case "Click"
                                            Call Edit_Scaling_Code()
                                    End Select
                                Case "SelectCommand"
                                    Select Case commandEvent
                                        Case "Click"
                                            ' The current Channel_ScalingID text is handed to the
                                            ' search, then saved back into the same column;
                                            ' SaveTextValue receives whatever valoresearch_SE
                                            ' holds after Search_Scaling_Code returns.
                                            Dim valoresearch_SE As String = LandaVik.StringModule.StringaNonNull(aTmpRow, "Channel_ScalingID")
                                            Call Search_Scaling_Code(valoresearch_SE)
                                            Call DeviceCalibration.CalibrationImporter.SaveTextValue(aTmpRow, propertyItem_E.Name, valoresearch_SE, True, propertyItemForeColor, propertyItemFontBold, False, False)
                                    End Select
                            End Select
                    End Select
                Case ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.ComboBox
                    Select Case propertyItem_E.Name
                        Case "SelDataType"
                            ' Combo items arrive as the chosen text, so each case maps newValue
                            ' back to a position in the matching name list before calling the
                            ' matching SelectedIndexChanged_Code routine.
                            Dim selectedindex_SE As Integer = LandaVik.StringModule.GetIndexOfItemInList(Convert.ToString(newValue), DeviceCalibration.CalibrationImporter.CalibrationNames)
                            SelDataType_SelectedIndexChanged_Code(selectedindex_SE)
                        Case "RepresentationType"
                            ' CShort throws OverflowException if FindRepresentationType returns a
                            ' value outside -32768 to 32767.
                            Dim selectedindex_SE As Short = CShort(DeviceCalibration.CalibrationImporter.FindRepresentationType(DeviceCalibration.CalibrationImporter.LanguageOptions, Convert.ToString(newValue)))
                            SelRepresentationIndex_SelectedIndexChanged_Code(selectedindex_SE)
                        Case "LoggerNBytes"
                            Dim LoggerNBytes As Integer = LandaVik.StringModule.GetIndexOfItemInList(Convert.ToString(newValue), DeviceCalibration.CalibrationImporter.FactoryNames)
                            SelPer_SelectedIndexChanged_Code(LoggerNBytes)
                        Case "ListaCorrezioni"
                            ' ListaCorrezioni_SelectedIndexChanged_Code ignores any negative
                            ' index, so CorrectionType changes only when GetIndexOfItemInList
                            ' returns 0 or more.
                            Dim selectedindex_SE As Integer = LandaVik.StringModule.GetIndexOfItemInList(Convert.ToString(newValue), DeviceCalibration.CalibrationImporter.CorrectionTypeNames)
                            ListaCorrezioni_SelectedIndexChanged_Code(selectedindex_SE)
                    End Select
                Case ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.TextBox, ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.CheckBox
                    Select Case propertyItem_E.Name
                        Case "Notes"
                            ' Notes text is stored as typed, with no numeric conversion and no
                            ' channel bar update.
                            Dim valoresearch_SE As String = CStr(newValue)
                            Call DeviceCalibration.CalibrationImporter.SaveTextValue(aTmpRow, propertyItem_E.Name, valoresearch_SE, True, propertyItemForeColor, propertyItemFontBold, False, False)
                        Case "CanDatiDefault_Scalato"
                            Dim valoresearch_SE As String = CStr(newValue)
                            ' The typed default is converted before display. Gains and offsets
                            ' come from the CanDati boxes through Val, which reads up to the first
                            ' character it cannot parse, uses a period as decimal separator and
                            ' gives 0 for non-numeric text. NByteSingleValue supplies the byte
                            ' width for the integer path.
                            Call ConvertScaledValue(DeviceCalibration.CalibrationImporter.IsCurrentTypeOne(), DeviceCalibration.CalibrationImporter.IsCurrentChannelFloat(), CInt(aTmpRow.Item("NByteSingleValue")), valoresearch_SE,
                                CType(Val(CanDatiG1.Text), Double),
                                CType(Val(CanDatiO1.Text), Double),
                                CType(Val(CanDatiG2.Text), Double),
                                CType(Val(CanDatiO2.Text), Double))

                            ' The item's current colours go to ConvertAndDisplayValue and then to
                            ' ChangeItem together with the converted text; this case does not call
                            ' SaveTextValue itself.
                            Dim propertyItemForeColor_SE As Color = propertyItem_E.Foregroundcolor
                            Dim propertyItemBackColor_SE As Color = propertyItem_E.Backgroundcolor
                            Call ConvertAndDisplayValue(valoresearch_SE, propertyItemForeColor_SE, propertyItemBackColor_SE)
                            DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsBar.ChangeItem(associatedRow, Nothing, valoresearch_SE, Nothing, Nothing, Nothing, propertyItemForeColor_SE, propertyItemBackColor_SE, Double.NaN, Double.NaN, Nothing)

                        Case Else
                            ' Every other text or check box item is saved under the column named
                            ' after the item.
                            Dim valoresearch_SE As String = CStr(newValue)
                            Select Case propertyItem_E.Name
                                ' Only the graph limits go through the scaling, so a MinGraph or
                                ' MaxGraph entry is stored as the text ConvertScaledValue returns
                                ' rather than as typed.
                                Case "MinGraph", "MaxGraph"
                                    Call ConvertScaledValue(DeviceCalibration.CalibrationImporter.IsCurrentTypeOne(), DeviceCalibration.CalibrationImporter.IsCurrentChannelFloat(), CInt(aTmpRow.Item("NByteSingleValue")), valoresearch_SE,
                                        CType(Val(CanDatiG1.Text), Double),
                                        CType(Val(CanDatiO1.Text), Double),
                                        CType(Val(CanDatiG2.Text), Double),
                                        CType(Val(CanDatiO2.Text), Double))
                            End Select
                            ' The bar item is rewritten with the stored text only when
                            ' SaveTextValue returns True.
                            If DeviceCalibration.CalibrationImporter.SaveTextValue(aTmpRow, propertyItem_E.Name, valoresearch_SE, True, propertyItemForeColor, propertyItemFontBold, False, False) Then DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsBar.ChangeItem(associatedRow, Nothing, valoresearch_SE, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
                    End Select
                Case ValnoTix.Types.PROPERTYCONTROL_ITEMTYPE.CheckEdit
                    ' CheckEdit values are written straight into the row, bypassing SaveTextValue,
                    ' and only while the device database is open and checked.
                    Dim valoresearch_SE As Boolean = CBool(newValue)
                    If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
                    ' Writing only on a real change keeps a toggle back to the stored value from
                    ' setting LogicallyDeclaredChangeFlag; the error highlight is cleared before
                    ' the write and the grid state restored after the refresh.
                    If Convert.ToBoolean(aTmpRow(propertyItem_E.Name)) <> valoresearch_SE Then
                        Call DeviceCalibration.CalibrationImporter.CleanErrorOnSelectedCellRange(CHANNELS_ALL)
                        aTmpRow(propertyItem_E.Name) = valoresearch_SE ' commit!
                        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                        Call DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
                        Call DeviceCalibration.CalibrationImporter.RestoreSuperGridState(CHANNELS_ALL)
                    End If
            End Select
            ' While EditorFlagFillingControls is set, the error state, defaults and min/max recalculation are
            ' skipped for this edit.
            If Not DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls Then
                ' A negative BindingSource position means no current record, and then error state,
                ' defaults and recalculation are all skipped.
                If Not Me.ChannelsNavigator.BindingSource.Position < 0 Then
                    ' The error state is derived from the representation index of the current
                    ' row's Type column, read after the edit above has been applied.
                    Call DeviceCalibration.CalibrationImporter.SetChannelErrorState(CInt(DeviceContext.ActiveDevice.CurrentDevice.GetRepresentationIndex_WITHOUTPOTFLAG(DeviceCalibration.CalibrationImporter.GetCurrentChannelRow(), "Type")))
                    Call DeviceCalibration.CalibrationImporter.RefreshChannelDefaults()
                    ' logDeclaresChangeFlag is shared by the two re-examination calls; if either
                    ' sets it, the change flag is declared, the grid is refreshed as after a
                    ' direct edit, and the bar's graph range and format items are rebuilt.
                    Dim logDeclaresChangeFlag As Boolean = False
                    Call DeviceContext.ActiveDevice.CurrentDevice.RiesaminaContenutoCampiChannelsPerUnaRiga(DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, True, aTmpRow, logDeclaresChangeFlag)
                    Call DeviceContext.ActiveDevice.CurrentDevice.RicalcolaMinEMaxInRigaCanale(DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, aTmpRow, DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, logDeclaresChangeFlag)

                    If logDeclaresChangeFlag Then
                        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                        Call DeviceCalibration.CalibrationImporter.CleanErrorOnSelectedCellRange(CHANNELS_ALL)
                        Call DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
                        Call DeviceCalibration.CalibrationImporter.RestoreSuperGridState(CHANNELS_ALL)
                        Call RefreshGraphRangeItems()
                        Call RefreshFormatItem()

                    End If
                End If
            End If
            ' Runs after every accepted event, whether or not EditorFlagFillingControls is set or
            ' a record is current, so the detail panel is reloaded from the row each time.
            Call DeviceCalibration.CalibrationImporter.LoadChannelDetails()
        End If
    End Sub
#Region "Worksheet Utils from/to physical to/from internal"


    ''' <summary>
    ''' Convertitore di rappresentazione fisica scalata.
    ''' Input Output in stringa decimale.
    ''' </summary>
    ''' <param name="thereiszero"></param>
    ''' <param name="isFloat"></param>
    ''' <param name="Nbytes"></param>
    ''' <param name="stringavalue"></param>
    ''' <param name="Gain1"></param>
    ''' <param name="Offset1"></param>
    ''' <param name="Gain2"></param>
    ''' <param name="Offset2"></param>
    ''' <remarks></remarks>
    Private Sub ConvertScaledValue(ByVal thereiszero As Boolean, ByVal isFloat As Boolean,
                                   ByVal Nbytes As Integer, ByRef stringavalue As String,
                                   ByVal Gain1 As Double, ByVal Offset1 As Double,
                                   ByVal Gain2 As Double, ByVal Offset2 As Double)
        ' The row is fetched only to stop when no channel is current; the conversion itself uses
        ' just the parameters.
        Dim aTmpRow As DataRow = DeviceCalibration.CalibrationImporter.GetCurrentChannelRow()
        If aTmpRow Is Nothing Then Exit Sub
        ' A new converter is built on each call from the two gain and offset pairs; the remaining
        ' constructor arguments are fixed.
        Dim mySC As New GallaNor.ScaleConverter(Gain1, Offset1, Gain2, Offset2, 1.0, 0.0, 1, 0, 0, 0, 0)
        Dim logflag As Boolean
        ' Float channels round-trip scaled to original and back to scaled as Double. Integer
        ' channels round-trip through the Nbytes-wide binary encoding, so the result is the value
        ' BintoingDecimal_X decodes from the integer that Ingtobin_X produced, not the typed text.
        If isFloat Then
            Dim tmpstring = stringavalue
            Dim tmp As Double = CDbl(LandaVik.StringModule.ValVirgoleDouble(tmpstring, False))
            Dim tmp_noscaled As Double = mySC.IngToIng_Scaled_to_Orig_X_Double(tmp, False)
            Dim tmp_iscaled As Double = mySC.IngOrigToScaledIng_X_Double(tmp_noscaled)
            ' stringavalue is ByRef, so callers see this re-formatted value and then save or
            ' display it.
            stringavalue = GallaNor.MathModule.PreciseRepresentation(tmp_iscaled)
        Else
            Dim tmpstring = stringavalue
            Dim tmp As Decimal = LandaVik.StringModule.ValVirgoleDecimal(tmpstring, False)
            Dim irep As System.Numerics.BigInteger = mySC.Ingtobin_X(tmp, Nbytes, thereiszero, logflag)
            tmp = mySC.BintoingDecimal_X(irep, Nbytes, thereiszero)
            ' Same ByRef overwrite for the integer path, with the decoded Decimal formatted by
            ' PreciseRepresentation.
            stringavalue = GallaNor.MathModule.PreciseRepresentation(tmp)
        End If

    End Sub


#End Region


#Region "channels Button"

    ''' <summary>
    ''' Abilita la validazione automatica e verifica i canali sul file ELF del device corrente.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ChannelsNavigator_GestioneVariabiliELF_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChannelsNavigator_GestioneVariabiliELF.Click

        ' Starting validation also switches on automatic validation for the session and sets the
        ' descriptor's check box to match; nothing here turns it back off.
        If Not Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag Then
            Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag = True
            DeviceEditorHost.EditorStartup.CurrentDescriptor.AutomaticValidationIsEnabledDuringCurrentSession.Checked = Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag
        End If
        Dim CN As Integer = DeviceCalibration.CalibrationImporter.GetCurrentChannelIndex()
        Call DeviceCalibration.CalibrationImporter.CleanErrorOnSelectedCellRange(CHANNELS_ALL)
        ' The channels control stays hidden from before the validation run until after the grid
        ' state is restored, so the grid is not shown while validation and regrouping run.
        DeviceEditorControlRegistry.ControlRegistry.GetChannels().Visible = False
        Dim tmpelfName As String
        Dim tmpelfData As Date

        ' The returned name is the file the validation workflow runs against.
        tmpelfName = DeviceContext.ActiveDevice.CurrentDevice.GetCompletoELFESTNameAndData(tmpelfData)
        Dim success As Boolean = False
        ' success is filled by the workflow, but the steps below run whatever its value.
        Call ElfSymbolValidation.ElfValidationWorkflow.RunWithControlsDisabled(tmpelfName, False, "Channels", success)

        Call DeviceCalibration.CalibrationImporter.RefreshChannelsGroups()
        ' After regrouping the selection moves to the last channel, e.g. with 12 rows the position
        ' becomes 11; with no rows the position is left unchanged.
        If ChannelsNavigator.BindingSource.List.Count > 0 Then DeviceEditorControlRegistry.ControlRegistry.GetChannels().ChannelsNavigator.BindingSource.Position = ChannelsNavigator.BindingSource.List.Count - 1

        ' Details are loaded after the position change, so they describe the newly selected last
        ' channel.
        Call DeviceCalibration.CalibrationImporter.LoadChannelDetails()

        Call DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
        Call DeviceCalibration.CalibrationImporter.RestoreSuperGridState(CHANNELS_ALL)
        DeviceEditorControlRegistry.ControlRegistry.GetChannels().Visible = True
    End Sub

#End Region

    ''' <summary>
    ''' AddItemButton: aggiunge un nuovo canale
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ChannelsNavigator_AddNewItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ChannelsNavigator_AddNewItem.Click
        AddChannels()
    End Sub

    ''' <summary>
    ''' DeleteItemButton: cancella i canali selezionati
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ChannelsNavigator_DeleteItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ChannelsNavigator_DeleteItem.Click
        DeleteSelectedChannels()
    End Sub

    ''' <summary>
    ''' These navigator handlers only delegate to routines of this control and change no state
    ''' themselves.
    ''' </summary>
    Private Sub ChannelsNavigator_Inherits_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ChannelsNavigator_Inherits.Click
        RefreshChannelsView()
    End Sub

    Private Sub OnCompleteFromDeviceClick(ByVal sender As Object, ByVal e As EventArgs) Handles ChannelsNavigator_CompleteWithDevice.Click
        CompletaCanaliConAltroDevice()
    End Sub

    Private Sub OnCompleteFromA2LClick(ByVal sender As Object, ByVal e As EventArgs) Handles ChannelsNavigator_ImportFromA2l.Click
        CompletaCanaliConA2L()
    End Sub

    ''' <summary>
    ''' Ricerca nella griglia, senza distinzione tra maiuscole e minuscole,
    ''' del testo digitato nel campo associato.
    ''' Il risultato è il posizionamento sul primo record, dopo quello corrente,
    ''' che contiene nei campi VarNameL, DescL o FactoryName
    ''' un valore corrispondente (operatore Like); altrimenti la ricerca riparte dall'inizio.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub OnSearchKeyDown(sender As Object, e As KeyEventArgs) Handles RICERCATO_Channel.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter ' enter
                ' Only Enter starts a search; other keys are not handled here.
                Dim ricercato As String = RICERCATO_Channel.Text
                ' The search columns are built from the current table: every column whose name
                ' starts with VarNameL or DescL, plus FactoryName. For example, columns VarNameL1,
                ' DescL1, FactoryName and Notes give three search columns.
                Dim arrayOfSelRowstring() As String = {}
                Dim valueOfmemocurrentrowposition As Integer = ChannelsNavigator.BindingSource.Position()
                Dim indiceiniziale As Integer = valueOfmemocurrentrowposition
                ' ToTable copies the rows in the DataView's order, and the loops below use those
                ' indices as BindingSource positions.
                Dim TmpTable As DataTable = CType(ChannelsNavigator.BindingSource.DataSource, DataView).ToTable

                Dim dColumn As DataColumn
                For Each dColumn In TmpTable.Columns
                    If dColumn.ColumnName.StartsWith("VarNameL") Or dColumn.ColumnName.StartsWith("DescL") Or dColumn.ColumnName = "FactoryName" Then
                        ReDim Preserve arrayOfSelRowstring(UBound(arrayOfSelRowstring) + 1)
                        arrayOfSelRowstring(UBound(arrayOfSelRowstring)) = dColumn.ColumnName
                    End If
                Next 'dColumn
                ' The typed text is trimmed, uppercased and escaped before being used as a Like
                ' pattern, and each cell is uppercased too, which makes the match
                ' case-insensitive. No wildcards are added here, so a partial value matches only
                ' if the escaped pattern allows it.
                ricercato = DeviceCalibration.CalibrationImporter.EscapeLikePattern(UCase(Trim(ricercato)))
                Dim cnt1 As Integer
                ' First pass scans from the row after the current one to the end; a hit jumps
                ' straight to the position assignment.
                For cnt1 = indiceiniziale + 1 To CInt(TmpTable.Rows.Count - 1)
                    Dim cnt2 As Integer
                    For cnt2 = 0 To UBound(arrayOfSelRowstring)
                        Dim Retrieved As String = UCase(CStr(TmpTable.Rows(cnt1).Item(arrayOfSelRowstring(cnt2))))
                        If (Retrieved Like ricercato) Then
                            valueOfmemocurrentrowposition = cnt1 'trovato
                            GoTo trovatobwd_1
                        End If
                    Next
                Next

                Dim cnt4 As Integer
                ' Second pass wraps to the top and scans up to and including the current row. For
                ' example, with 10 rows and current 5, rows 6 to 9 are tried first, then 0 to 5.
                ' If neither pass matches, the position is set back to its original value.
                For cnt4 = 0 To valueOfmemocurrentrowposition
                    Dim cnt5 As Integer
                    For cnt5 = 0 To UBound(arrayOfSelRowstring)
                        Dim Retrieved As String = UCase(CStr(TmpTable.Rows(cnt4).Item(arrayOfSelRowstring(cnt5))))
                        If (Retrieved Like ricercato) Then
                            valueOfmemocurrentrowposition = cnt4 'trovato
                            GoTo trovatobwd_1
                        End If
                    Next
                Next
trovatobwd_1:
                ChannelsNavigator.BindingSource.Position = valueOfmemocurrentrowposition
        End Select
    End Sub


#Region "Informazioni Fisiche"
    'Informazioni Fisiche

    Private Sub OnScalaTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Any text change in a scale box goes through PersoScala.
        PersoScala(CType(sender, System.Windows.Forms.TextBox))
    End Sub

    ''' <summary>
    ''' Le textbox della scala intercettano il tasto <enter>
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub OnScalaKeyDown(sender As Object, e As KeyEventArgs)
        ' Every key down in a scale box is routed to TastoScala, which acts only on Return.
        TastoScala(CType(sender, System.Windows.Forms.TextBox), e)
    End Sub

#End Region

    ''' <summary>
    ''' Unlike OnScaleValidate, this leave handler runs even while EditorFlagFillingControls is set.
    ''' </summary>
    Private Sub OnTextBoxLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        DeviceCalibration.CalibrationImporter.ApplyDataRowToTextBoxWithFlag(CType(sender, System.Windows.Forms.TextBox), DeviceCalibration.CalibrationImporter.GetCurrentChannelRow())
    End Sub

    ''' <summary>
    ''' Called on each scale text change. It passes the box and the current row to
    ''' ApplyDataRowToTextBox, then recalculates the row's min and max. Details are reloaded only
    ''' when FlagReevaluation comes back set. Nothing happens while EditorFlagFillingControls is set
    ''' or when no channel is current.
    ''' </summary>
    Public Sub PersoScala(ByVal ctrl As System.Windows.Forms.TextBox)
        Dim aTmpRow As DataRow
        Dim FlagReevaluation As Boolean
        If Not DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls Then
            aTmpRow = DeviceCalibration.CalibrationImporter.GetCurrentChannelRow()
            If aTmpRow Is Nothing Then Exit Sub
            Call DeviceCalibration.CalibrationImporter.ApplyDataRowToTextBox(ctrl, aTmpRow)
            Call DeviceContext.ActiveDevice.CurrentDevice.RicalcolaMinEMaxInRigaCanale(DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, aTmpRow, DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, FlagReevaluation)
            If FlagReevaluation Then Call DeviceCalibration.CalibrationImporter.LoadChannelDetails()
        End If
    End Sub

    ''' <summary>
    ''' Only Return commits a scale box. The box is bound to the current row with the key event, min
    ''' and max are recalculated, and details are reloaded when FlagReevaluation comes back set.
    ''' </summary>
    Public Sub TastoScala(ByVal ctrl As TextBox, ByVal e As KeyEventArgs)
        If Not DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls Then
            If e.KeyCode = System.Windows.Forms.Keys.Return Then
                Call DeviceCalibration.CalibrationImporter.BindElementOfTextboxControlToDataRow(ctrl, e, DeviceCalibration.CalibrationImporter.GetCurrentChannelRow())
                If DeviceCalibration.CalibrationImporter.GetCurrentChannelRow() Is Nothing Then Exit Sub

                Dim FlagReevaluation As Boolean
                ' The current row is fetched again here, so the recalculation works on the row
                ' that is current after the bind.
                Call DeviceContext.ActiveDevice.CurrentDevice.RicalcolaMinEMaxInRigaCanale(DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, DeviceCalibration.CalibrationImporter.GetCurrentChannelRow(), DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, FlagReevaluation)

                If FlagReevaluation Then
                    Call DeviceCalibration.CalibrationImporter.LoadChannelDetails()
                End If

            End If
        End If


    End Sub

    Private Sub CanDatiDefault_KeyDown(sender As Object, e As KeyEventArgs) Handles CanDatiDefault.KeyDown
        ' Each key down is passed to BindElementOfTextboxControlToDataRow together with its
        ' KeyEventArgs, unless EditorFlagFillingControls is set.
        If Not DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls Then DeviceCalibration.CalibrationImporter.BindElementOfTextboxControlToDataRow(CType(sender, TextBox), e, DeviceCalibration.CalibrationImporter.GetCurrentChannelRow())
    End Sub

    ''' <summary>
    ''' Hands the box and the current row to ApplyDataRowToTextBox when focus leaves, unless
    ''' controls are being filled.
    ''' </summary>
    Private Sub CanDatiDefault_LostFocus(sender As Object, e As EventArgs) Handles CanDatiDefault.LostFocus
        If Not DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls Then
            DeviceCalibration.CalibrationImporter.ApplyDataRowToTextBox(CType(sender, TextBox), DeviceCalibration.CalibrationImporter.GetCurrentChannelRow())
        End If
    End Sub

    Private Sub CanDatiDefault_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CanDatiDefault.TextChanged
        If Not DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls Then
            ' This runs on every text change of CanDatiDefault, reapplying the current row's value
            ' to the box unless EditorFlagFillingControls is set.
            Call DeviceCalibration.CalibrationImporter.ApplyDataRowToTextBox(CType(sender, TextBox), DeviceCalibration.CalibrationImporter.GetCurrentChannelRow())
        End If

    End Sub

    ''' <summary>
    ''' Validation of a scale box is ignored while EditorFlagFillingControls is set.
    ''' </summary>
    Private Sub OnScaleValidate(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls Then DeviceCalibration.CalibrationImporter.ApplyDataRowToTextBoxWithFlag(CType(sender, Windows.Forms.TextBox), DeviceCalibration.CalibrationImporter.GetCurrentChannelRow())

    End Sub

    ''' <summary>
    ''' Every key up, not only Return, is passed to BindElementOfTextboxControlToDataRow, unlike
    ''' TastoScala.
    ''' </summary>
    Private Sub OnScaleKeyUp(sender As Object, e As KeyEventArgs)
        If Not DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls Then DeviceCalibration.CalibrationImporter.BindElementOfTextboxControlToDataRow(CType(sender, TextBox), e, DeviceCalibration.CalibrationImporter.GetCurrentChannelRow())
    End Sub

    ''' <summary>
    ''' Runs on every text change of CanDatiLoggerNBytes, even while EditorFlagFillingControls is
    ''' set, binding the box to the current row.
    ''' </summary>
    Private Sub OnLoggerNBytesChanged(sender As Object, e As EventArgs) Handles CanDatiLoggerNBytes.TextChanged
        Dim aTmpRow As DataRow = DeviceCalibration.CalibrationImporter.GetCurrentChannelRow()
        If aTmpRow Is Nothing Then Exit Sub
        If aTmpRow IsNot Nothing Then
            DeviceCalibration.CalibrationImporter.BindTextBoxValue(aTmpRow, CanDatiLoggerNBytes, False, "", False, False)
        End If
    End Sub

    ''' <summary>
    '''  Registra nella riga del canale corrente il tipo di correzione selezionato
    ''' </summary>
    ''' <param name="ListaCorrezioni_SelectedIndex"></param>
    ''' <remarks></remarks>
    Public Sub ListaCorrezioni_SelectedIndexChanged_Code(ByVal ListaCorrezioni_SelectedIndex As Integer)
        ' Nothing is stored unless the device database is open and checked and a channel is
        ' current.
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
        Dim aTmpRow As DataRow = DeviceCalibration.CalibrationImporter.GetCurrentChannelRow()
        If aTmpRow Is Nothing Then Exit Sub

        ' CorrectionType is stored and compared as the index text. For example, index 2 is written
        ' as "2", and choosing 2 again when the row already holds "2" changes nothing and triggers
        ' no refresh. CShort throws OverflowException for an index above 32767.
        If ListaCorrezioni_SelectedIndex >= 0 Then
            Dim contenutoCombo As Short = CShort(ListaCorrezioni_SelectedIndex)
            If CStr(aTmpRow("CorrectionType")) <> CStr(contenutoCombo) Then
                aTmpRow("CorrectionType") = CStr(contenutoCombo)
                DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                Call DeviceCalibration.CalibrationImporter.CleanErrorOnSelectedCellRange(CHANNELS_ALL)
                Call DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
                Call DeviceCalibration.CalibrationImporter.RestoreSuperGridState(CHANNELS_ALL)


            End If
        End If
    End Sub
End Class
End Namespace
