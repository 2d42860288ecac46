' Copies the selected memory-area record into this editor's fields and rebuilds the learn grid
' from it. The method first checks that the memory map is loaded. It then turns on the filling
' flag through ExchangeFillingControlsFlag, and fetches the current row from _memoryAreaManager.
' Next it checks that row's calibration settings and copies each column into its control, with a
' localized tooltip. After the Try block it always enables the via-combo, runs the address checks,
' applies the layout for the CalibrationType, restores the flag and updates the validated column.
' Any error in the filling is logged and turns the layout argument into -1.
Imports BRISATIXDbClassLibrary.ZenbeDor
Imports GallaNor
Imports System.Windows.Forms
Imports BRISATIXDbClassLibrary
Imports System.Data.OleDb
Imports IxneLor.FormAndControlModule
Namespace IxdeLio
Partial Public Class Memory_Control
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Loads the selected memory area's record into the edit fields and sets their tooltips. It
    ''' then rebuilds the single-row learn grid. It does nothing at all while EditorFlagMemoryMapLoaded is off.
    ''' </summary>
    Public Sub LeggiValoriRecordMemoryMap()
        ' The guard returns before the filling flag is swapped, so an early exit leaves nothing to
        ' restore.
        If Not DeviceEditorControlRegistry.ControlRegistry.EditorFlagMemoryMapLoaded Then Exit Sub
        ' The value returned here is kept and passed back to the same method at the end. The flag
        ' then goes back to what it was before this call, which also holds when this method runs
        ' inside another fill.
        Dim LocalScreenUpdating As Boolean = DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(True)
        ' Used only as the menu key for the learn-grid column headers.
        Dim ModuleName As String = "frmDeviceEditor"
        Dim drCurrent As DataRow
        ' This ends as 0 when no area is selected, as the record's CalibrationType on success, or
        ' as -1 after an exception. That value is then passed to both layout methods after the Try
        ' block.
        Dim FileAddresstype As Int32 = 0
        Try
            ' The index is stored in the field, not a local, so other members see the current
            ' selection. A negative value skips all filling, but the steps after the Try block
            ' still run.
            _currentRowIndex = _memoryAreaManager.CurrentMemoryAreaIndex
            If Not (_currentRowIndex < 0) Then
                drCurrent = _memoryAreaManager.GetCurrentMemoryAreaRecord()
                'qui reimposto ad un valore di flash sicuro
                If Not DeviceContext.ActiveDevice.CurrentDevice.CheckIfCalibrationExtensionMatchesTheCalibrationTypeAndIfItDoesNotSetItToPredefinedValuesInDb(drCurrent) Or Not DeviceContext.ActiveDevice.CurrentDevice.IfMemoryAreaIsIsNotACalibrationAndCheckAndResetCalibrationOnlyParameters(drCurrent) Then
                    DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                    ResetMemoryAreaState()
                End If

                ' The column name is built from the language number. For example, language 2 gives
                ' "DescL2": Str puts a leading space before a positive number, and Trim removes
                ' it. The Tag gets the same name.
                MemoryItemDescription.Text = drCurrent("DescL" & Trim(Str(SharedVars.extern_Selected_Language)))
                MemoryItemDescription.Tag = "DescL" & Trim(Str(SharedVars.extern_Selected_Language))
                ' These assignments convert the row values to text or Boolean implicitly. A DBNull
                ' in any of these columns throws, so the catch block ends the filling there.
                ' Fields after that point keep the previous record's values.
                SRecordStartAddress.Text = drCurrent("SRecordStartAddress")
                ' Address tooltips join two localized entries with a blank line between them.
                _toolTip.SetToolTip(SRecordStartAddress, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS", Nothing) & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP", Nothing))
                SRecordMaxSize.Text = drCurrent("SRecordMaxSize")

                _toolTip.SetToolTip(SRecordMaxSize, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "SIZE", Nothing))
                SRecordFill.Text = drCurrent("SRecordFill")
                _toolTip.SetToolTip(SRecordFill, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "FILLER", Nothing))

                ' SRecordAutoGen may be missing from the table. In that case the checkbox is not
                ' touched and keeps the previous record's state, but its tooltip is still set.
                If drCurrent.Table.Columns.Contains("SRecordAutoGen") Then AutomaticallyCreateS19CopyOfHdrCptFile.Checked = drCurrent("SRecordAutoGen")
                _toolTip.SetToolTip(AutomaticallyCreateS19CopyOfHdrCptFile, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "CHECK_AUTO_SRecord", Nothing))

                ID_Extension.Text = drCurrent("ID")


                BinaryBox.Checked = drCurrent("Binary_Format")
                _toolTip.SetToolTip(BinaryBox, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "BINARYFORMAT", Nothing))

                ' CalibrationType is used directly as the ModeComboBox index, so it must be within
                ' the combo's item range. A value outside that range throws, and the catch block
                ' turns FileAddresstype into -1.
                FileAddresstype = Convert.ToInt32(drCurrent("CalibrationType"))
                ModeComboBox.SelectedIndex = FileAddresstype
                Dim CurValueModel As String = drCurrent("ID")
                If CurValueModel <> ID_Extension.Text Then
                    ID_Extension.Text = CurValueModel
                End If
                XA_FlashStartAddress.Text = drCurrent("XA_FlashStartAddress")
                _toolTip.SetToolTip(XA_FlashStartAddress, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS_K1", Nothing) & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP", Nothing))

                XA_AMMStartAddress.Text = drCurrent("XA_AMMStartAddress")
                ' In mode 2 the start-address tooltip gets an extra VALUE entry before the address
                ' text.
                If ModeComboBox.SelectedIndex = 2 Then
                    _toolTip.SetToolTip(XA_AMMStartAddress, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "VALUE", Nothing) & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS", Nothing) & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP", Nothing))
                Else
                    _toolTip.SetToolTip(XA_AMMStartAddress, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS", Nothing) & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP", Nothing))
                End If
                XAV_SizeBox.Text = drCurrent("XAV_SizeValue")
                _toolTip.SetToolTip(XAV_SizeBox, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "VALUE", Nothing) & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP", Nothing))
                ' Size and stop address are treated as alternatives. For example, if XAV_SizeValue
                ' is "100", the stop box is shown empty whatever stop address is stored.
                If XAV_SizeBox.Text = "" Then
                    'SizeValue is empty
                    XA_AMMStopAddress.Text = drCurrent("XA_AMMStopAddress")
                Else
                    XA_AMMStopAddress.Text = ""
                End If
                _toolTip.SetToolTip(XA_AMMStopAddress, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS", Nothing) & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP", Nothing))

                XAV_PageSizeValue.Text = drCurrent("XAV_PageSizeValue")
                _toolTip.SetToolTip(XAV_PageSizeValue, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "PAGESIZE", Nothing) & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "VALUE_E", Nothing))

                ' The same helper serves both groups: the suffix "" here and "_PermanentWrite"
                ' below choose which set of columns it reads.
                ByteUpdateDelay.Text = ByteUpdateDelayFromOpenedDatabase(drCurrent, "")
                _toolTip.SetToolTip(ByteUpdateDelay, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "CALIBRATIONPAUSE", Nothing))

                ' The PermanentWrite group repeats the rules of the group above on its own
                ' "_PermanentWrite" columns, including the mode-2 tooltip.
                XA_AMMStartAddress_PermanentWrite.Text = drCurrent("XA_AMMStartAddress_PermanentWrite")
                If ModeComboBox.SelectedIndex = 2 Then
                    _toolTip.SetToolTip(XA_AMMStartAddress_PermanentWrite, _
                                       Gestione_ToolTip(SharedVars.ApplicationMenu, _
                                                        SharedVars.CommonMenu, _
                                                        SharedVars.Extern_LinguaSel, _
                                                        "VALUE", _
                                                        Nothing) & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, _
                                                                                                      SharedVars.CommonMenu, _
                                                                                                      SharedVars.Extern_LinguaSel, _
                                                                                                      "ADDRESS", _
                                                                                                      Nothing) & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, _
                                                                                                                                                    SharedVars.CommonMenu, _
                                                                                                                                                    SharedVars.Extern_LinguaSel, _
                                                                                                                                                    "XA_TOOLTIP", _
                                                                                                                                                    Nothing))
                Else
                    _toolTip.SetToolTip(XA_AMMStartAddress_PermanentWrite, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS", Nothing) & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP", Nothing))
                End If
                XAV_SizeBox_PermanentWrite.Text = drCurrent("XAV_SizeValue_PermanentWrite")
                _toolTip.SetToolTip(XAV_SizeBox_PermanentWrite, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "VALUE", Nothing) & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP", Nothing))
                ' Same rule as above: a non-empty permanent-write size blanks the permanent-write
                ' stop address.
                If XAV_SizeBox_PermanentWrite.Text = "" Then
                    'SizeValue is empty
                    XA_AMMStopAddress_PermanentWrite.Text = drCurrent("XA_AMMStopAddress_PermanentWrite")
                Else
                    XA_AMMStopAddress_PermanentWrite.Text = ""
                End If
                _toolTip.SetToolTip(XA_AMMStopAddress_PermanentWrite, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS", Nothing) & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP", Nothing))

                XAV_PageSizeValue_PermanentWrite.Text = drCurrent("XAV_PageSizeValue_PermanentWrite")
                _toolTip.SetToolTip(XAV_PageSizeValue_PermanentWrite, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "PAGESIZE", Nothing) & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "VALUE_E", Nothing))

                ByteUpdateDelay_PermanentWrite.Text = ByteUpdateDelayFromOpenedDatabase(drCurrent, "_PermanentWrite")
                _toolTip.SetToolTip(ByteUpdateDelay_PermanentWrite, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "CALIBRATIONPAUSE", Nothing))

                ReadableByApplicationCheck.Checked = drCurrent("ReadableByApplication")
                _toolTip.SetToolTip(ReadableByApplicationCheck, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "READABLEBYAPP", Nothing))

                EditableBox.Checked = drCurrent("Editable")
                _toolTip.SetToolTip(EditableBox, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "EDITABLE", Nothing))
                ReadOnlyBox.Checked = drCurrent("ReadOnly")
                _toolTip.SetToolTip(ReadOnlyBox, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "READONLY", Nothing))

                LearnEnable.Checked = drCurrent("LearnEnable")
                ' The learn group box shows only when the record enables learning and
                ' CompleteFromReducedDb is set. And evaluates both sides, so CBool on the column
                ' always runs.
                learnGB.Visible = (CBool(drCurrent("LearnEnable")) And DeviceEditorControlRegistry.ControlRegistry.CompleteFromReducedDb)
                ' The learn checkbox and grid can be edited only in mode 1, and only when
                ' CompleteFromReducedDb is set. In other modes they show the stored values but
                ' stay disabled.
                LearnEnable.Enabled = (ModeComboBox.SelectedIndex = 1 And DeviceEditorControlRegistry.ControlRegistry.CompleteFromReducedDb)
                LearnDataGrid.Enabled = (ModeComboBox.SelectedIndex = 1 And DeviceEditorControlRegistry.ControlRegistry.CompleteFromReducedDb)

                ' The byte-order combo reads the FileAddressType column. The local
                ' FileAddresstype, by contrast, holds CalibrationType.
                ByteOrderComboBox.SelectedIndex = drCurrent("FileAddressType")
                ' ConversionCodes maps each combo index to a stored code, and the first match
                ' wins. If no code matches, SelectedIndex keeps its previous value.
                ' ConversionCodes needs at least as many entries as the combo has items.
                For i As Int32 = 0 To ToDeviceViaComboBox.Items.Count - 1
                    If DeviceCalibration.CalibrationImporter.ConversionCodes(i) = CInt(drCurrent("ToDeviceVia")) Then
                        ToDeviceViaComboBox.SelectedIndex = i
                        Exit For
                    End If
                Next
                ' These columns are integers, and only a value of exactly 1 checks the box.
                SendStartAddressAndSize.Checked = (CInt(drCurrent("SendStartAddressAndSize")) = 1)
                SendSizeAfterACK.Checked = (CInt(drCurrent("SendSizeAfterACK")) = 1)
                SendStartAddressAndSizeAfterACK.Checked = (CInt(drCurrent("SendStartAddressAndSizeAfterACK")) = 1)
                PacketPacketuSecInterval.Text = drCurrent("PacketPacketuSecInterval")
                TimeOutToCheckSum.Text = drCurrent("TimeOutToCheckSum")
                mSecPauseAfterACK.Text = drCurrent("mSecPauseAfterACK")
                ManualOffOn.Checked = drCurrent("ManualOffOn")
                AllowRetry.Checked = drCurrent("AllowRetry")
                MaxSize.Text = drCurrent("MaxSize")
                TestIdDevice.Checked = drCurrent("TestIdDevice")
                TogetherWith.Text = drCurrent("TogetherWith")
                MaxShutDownTime.Text = drCurrent("MaxShutDownTime")
                XA_ShutDownTimeAddressBox.Text = drCurrent("XA_ShutDownTimeAddress")
                _toolTip.SetToolTip(XA_ShutDownTimeAddressBox, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS", Nothing) & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP", Nothing))

                G1ScalingShutDownTime.Text = drCurrent("G1ScalingShutDownTime")
                O1ScalingShutDownTime.Text = drCurrent("O1ScalingShutDownTime")
                G2ScalingShutDownTime.Text = drCurrent("G2ScalingShutDownTime")
                O2ScalingShutDownTime.Text = drCurrent("O2ScalingShutDownTime")
                FlashCodeStart.Text = drCurrent("FlashCodeStart")
                FlashCodeSize.Text = drCurrent("FlashCodeSize")
                ' Unlike SRecordAutoGen, a missing XA_ResetECUAddress column clears the field, so
                ' no stale value stays from the previous record.
                If drCurrent.Table.Columns.Contains("XA_ResetECUAddress") Then
                    XA_ResetECUAddress.Text = drCurrent("XA_ResetECUAddress")
                Else
                    XA_ResetECUAddress.Text = ""
                End If
                ' The reset address and its label show only in mode 3. The field is still filled
                ' in other modes, so its value stays in the hidden control.
                If ModeComboBox.SelectedIndex = 3 Then ' Per ora abilitato solo per CAL_EXP_VIA_MESSAGE
                    XA_ResetECUAddress.Visible = True
                    LabelReset.Visible = True
                Else
                    XA_ResetECUAddress.Visible = False
                    LabelReset.Visible = False
                End If
                _toolTip.SetToolTip(XA_ResetECUAddress, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS", Nothing) & vbCrLf & vbCrLf & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP", Nothing))

                MaxDownloadBuffer.Text = drCurrent("MaxDownloadBuffer")
                Comparison.Checked = drCurrent("Comparison")
                OutputMode.Text = drCurrent("OutputMode")
                ExternalApplicationFileName.Text = drCurrent("ExtApp_FileName")
                ' Each Tag holds the name of the column its text came from, as with the
                ' description field above.
                ExternalApplicationFileName.Tag = "ExtApp_FileName"
                ExternalApplicationParameters.Text = drCurrent("ExtApp_Parameters")
                ExternalApplicationParameters.Tag = "ExtApp_Parameters"
                ExternalApplicationPositiveReturnValues.Text = drCurrent("ExtApp_PositiveResults")
                ExternalApplicationPositiveReturnValues.Tag = "ExtApp_PositiveResults"

                ' qui mi creo il datagrid per le voci di learn

                LearnDataGrid.Rows.Clear()
                ' The grid is rebuilt from nothing on every call, rows before columns. Repeated
                ' calls therefore never pile up columns or rows.
                LearnDataGrid.Columns.Clear()

                ' Each grid column's Name matches a record column, and the header text is looked
                ' up by ModuleName and key. The copy loop below relies on those names matching.
                LearnDataGrid.Columns.Add("XA_LearnStartAddress", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_BEGADD", Nothing))
                LearnDataGrid.Columns.Add("XA_LearnStopAddress", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_ENDADD", Nothing))
                LearnDataGrid.Columns.Add("XAV_LearnSizeValue", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_SIZEV", Nothing))
                LearnDataGrid.Columns.Add("OffsetTInjLim", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_OTINJLIM", Nothing))
                LearnDataGrid.Columns.Add("OffsetTInjLearn", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_OTINJLEARN", Nothing))
                LearnDataGrid.Columns.Add("NumBrkX", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_NBRKX", Nothing))
                LearnDataGrid.Columns.Add("NumBrkY", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_NBRKY", Nothing))
                LearnDataGrid.Columns.Add("NumBrkT", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_NBRKT", Nothing))
                LearnDataGrid.Columns.Add("NumBrkXBoost", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_NBRKXBOOST", Nothing))
                LearnDataGrid.Columns.Add("NumBrkYBoost", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_NBRKYBOOST", Nothing))
                LearnDataGrid.Columns.Add("XA_ResetAddress", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_RESADD", Nothing))
                LearnDataGrid.Columns.Add("XA_EnableAddress", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_ENAADD", Nothing))
                LearnDataGrid.Columns.Add("XAV_OffsetTInjMapValue", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_OTIMAPV", Nothing))
                LearnDataGrid.Columns.Add("XAV_OffsetTInjMapBValue", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_OTIMAPBV", Nothing))
                LearnDataGrid.Columns.Add("XAV_OffsetTInjMapCValue", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_OTIMAPCV", Nothing))
                LearnDataGrid.Columns.Add("XAV_OffsetTInjMap3DValue", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_OTIMAP3DV", Nothing))
                LearnDataGrid.Columns.Add("XAV_OffsetActiveTinjMapByteValue", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_OATIMBV", Nothing))
                LearnDataGrid.Columns.Add("XAV_OffsetTypeMapValue", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_OTYPEMAPV", Nothing))
                LearnDataGrid.Columns.Add("XA_StartBoostAddress", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_BOOSTBEGADD", Nothing))
                LearnDataGrid.Columns.Add("XAV_OffsetBoostMapValue", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_BOOSTMAPOFFSET", Nothing))
                LearnDataGrid.Columns.Add("XA_DefaultStatusAddress", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_DEFAULTSTATUS", Nothing))
                LearnDataGrid.Columns.Add("XA_ResetFuelLearnAddress", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_RESETFUELLEARN", Nothing))
                LearnDataGrid.Columns.Add("XA_ResetBoostLearnAddress", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_RESETBOOSTLEARN", Nothing))
                LearnDataGrid.Columns.Add("XA_ResetKnockLearnAddress", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_RESETKNOCKLEARN", Nothing))
                LearnDataGrid.Columns.Add("XA_ThrottlePositionLearnAddress", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_RESETTHROTTLEPOSITIONLEARN", Nothing))

                ' The grid gets 29 columns in all.
                LearnDataGrid.Columns.Add("XA_ResetAllAddress", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_RESETALL", Nothing))
                LearnDataGrid.Columns.Add("XA_UpdateFuelLearnAddress", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_UPDATEFUELLEARN", Nothing))
                LearnDataGrid.Columns.Add("FuelLearnValueSize", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_FUELLEARNVALUESIZE", Nothing))
                LearnDataGrid.Columns.Add("TInjValueSize", VoceDiDatabaseMenu(SharedVars, ModuleName, "LEARN_TINJVALUESIZE", Nothing))


                ' The grid has exactly one row, which stands for the current memory area.
                LearnDataGrid.Rows.Add()
                For Each cc As DataGridViewColumn In LearnDataGrid.Columns
                    ' Columns that the table lacks, and DBNull values, leave their cells empty.
                    ' Other values are stored as strings.
                    If drCurrent.Table.Columns.Contains(cc.Name) Then
                        If Not IsDBNull(drCurrent(cc.Name)) Then LearnDataGrid.Rows(0).Cells(cc.Name).Value = CStr(drCurrent(cc.Name))
                    End If
                Next
            End If

        Catch ex As Exception
            ' The message is logged twice, and the rest of the filling is skipped. Controls filled
            ' before the failure keep the new values, while later ones keep the old. The -1 tells
            ' the layout calls below that no valid calibration type was read.
            SuperDebugPrintError(ex.Message)
            FileAddresstype = -1
            SuperDebugPrint(ex.Message)
        End Try
        ' This and the following steps run whether the filling succeeded, failed or was skipped
        ' because nothing was selected.
        ToDeviceViaComboBox.Enabled = DeviceEditorControlRegistry.ControlRegistry.CompleteFromReducedDb
        VerificheInizialiAIndirizzi()
        ' The layout and transmission adjustments depend on the calibration type found above: 0
        ' when nothing was selected, or -1 after an error.
        ApplySoftwareCategoryLayout(FileAddresstype)
        AdjustParametersBasedOnTransmissionType(FileAddresstype)

        ' The filling flag is restored only after the layout calls, so those calls still see
        ' filling as in progress.
        DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(LocalScreenUpdating)
        ' This runs last, after the flag has been restored.
        UpdateValidatedColumn()
    End Sub

End Class
End Namespace
