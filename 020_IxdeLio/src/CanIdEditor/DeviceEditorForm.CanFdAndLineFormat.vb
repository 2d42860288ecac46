' Keeps the device editor's line and CAN frame settings in step with three combo boxes: the
' application line type, the kernel line type and the application frame format. Each handler exits
' at once unless the active device's database file is open and checked. The line handlers first
' show or hide the bitrate, data bitrate and extended-ID controls and relabel the base address
' fields. They then write the choice into row 0 of the device's CommunicationLineSettings table
' and revalidate and recolour the CAN ids. The frame-format handler rewrites both application base
' CAN ids in the device's CAN_Id data and then marks the device as changed.
Imports IxdeLio.Generico
Imports GallaNor.CommonModuleAC
Imports LandaVik
Imports LandaVik.LorneNex

Namespace CanIdEditor
Partial Friend Class DeviceEditorForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Handles the application line selection. Index 0 is CAN, 1 is K, 2 is LIN and 3 is None, and
    ''' any other index falls back to CAN. With nothing selected (index -1) the method does nothing
    ''' at all. When the stored line changes, it also copies BitRate into Applied_BitRate and
    ''' refreshes the device properties and change flag. It then runs ValidateCanIds,
    ''' ValidateCanIdFields and RefreshCanIdColors, and passes the previous line value to
    ''' RefreshAppLineSettings.
    ''' </summary>
    Public Sub UpdateCanFdVisibility()
        If (DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False) Then Exit Sub

        Dim LineType As String
        If (Line_App.SelectedIndex >= 0) Then
            Select Case Line_App.SelectedIndex
                Case 0 : LineType = LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.CAN)
                Case 1 : LineType = LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.K)
                Case 2 : LineType = LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.LIN)
                Case 3 : LineType = LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.None)
                Case Else : LineType = LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.CAN)
            End Select

            ' Cases compare strings produced by the same FromCodeToString call, so the Case values
            ' always match the strings built above.
            Select Case LineType
                Case LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.None)
                    LabelIndcanbaseLabel_ECU_PC.Text = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                    LabelIndcanbaseLabel_PC_ECU.Text = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")

                    LabelBitrateApp.Visible = True
                    BitRate_App.Visible = True

                    LabelDataBitrate_App.Visible = True
                    DataBitRate_App.Visible = True
                    ' The None line is the only case that shows the data bitrate row. Copying row
                    ' 2's height into row 3 sizes it like the bitrate row, and the other cases
                    ' collapse it by setting the height to 0.
                    LineBitrateIdLayout.RowStyles(3).Height = LineBitrateIdLayout.RowStyles(2).Height

                    LayoutExtendedID_App.Visible = True
                    ' For None and CAN, an existing frame-format choice is kept and only an empty
                    ' one is set to index 0.
                    If CANFRAMEFORMATLIST_APP.SelectedIndex < 0 Then CANFRAMEFORMATLIST_APP.SelectedIndex = 0

                Case LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.CAN)
                    LabelIndcanbaseLabel_ECU_PC.Text = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                    LabelIndcanbaseLabel_PC_ECU.Text = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")

                    LabelBitrateApp.Visible = True
                    BitRate_App.Visible = True

                    LabelDataBitrate_App.Visible = False
                    DataBitRate_App.Visible = False
                    LineBitrateIdLayout.RowStyles(3).Height = 0

                    LayoutExtendedID_App.Visible = True
                    If CANFRAMEFORMATLIST_APP.SelectedIndex < 0 Then CANFRAMEFORMATLIST_APP.SelectedIndex = 0

                Case LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.K)
                    ' A K line does not keep bitrate index 4: it is moved down to index 3 before
                    ' the labels change, and other indexes are left alone.
                    If BitRate_App.SelectedIndex = 4 Then BitRate_App.SelectedIndex = 3

                    ' The K case is the only one that uses the K base address label keys. The
                    ' None, CAN and LIN cases all use the CAN keys.
                    LabelIndcanbaseLabel_ECU_PC.Text = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_M_KBASEADDRESS_ECUTOPC")
                    LabelIndcanbaseLabel_PC_ECU.Text = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_M_KBASEADDRESS_PCTOECU")

                    LabelBitrateApp.Visible = True
                    BitRate_App.Visible = True

                    LabelDataBitrate_App.Visible = False
                    DataBitRate_App.Visible = False
                    LineBitrateIdLayout.RowStyles(3).Height = 0

                    ' K and LIN always force frame format index 0 and hide the extended-ID layout.
                    ' Index 0 is the choice that UpdateAppExtendedIdFormat treats as a
                    ' non-extended id.
                    CANFRAMEFORMATLIST_APP.SelectedIndex = 0

                    LayoutExtendedID_App.Visible = False

                Case LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.LIN)
                    LabelIndcanbaseLabel_ECU_PC.Text = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                    LabelIndcanbaseLabel_PC_ECU.Text = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")

                    ' LIN is the only line that hides the bitrate label and combo as well.
                    LabelBitrateApp.Visible = False
                    BitRate_App.Visible = False

                    LabelDataBitrate_App.Visible = False
                    DataBitRate_App.Visible = False
                    LineBitrateIdLayout.RowStyles(3).Height = 0

                    CANFRAMEFORMATLIST_APP.SelectedIndex = 0

                    LayoutExtendedID_App.Visible = False
            End Select

            ' The previous value is read before the row is overwritten, so RefreshAppLineSettings
            ' can compare old and new. If the table has no Line column, it stays empty and nothing
            ' is written to the dataset.
            Dim OldLineValue As String = ""

            If (DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line") = True) Then
                OldLineValue = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Line")

                ' Writing only on a real change means that reselecting the same line leaves
                ' Applied_BitRate and the change flag untouched. For example, a stored "CAN" with
                ' CAN selected skips the whole block.
                If (CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Line")) <> LineType) Then
                    DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Line") = LineType
                    DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Applied_BitRate") = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("BitRate")
                    ' The device properties are rebuilt only after Line and Applied_BitRate are
                    ' written, so they are derived from the new values.
                    DeviceContext.ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()
                    DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
                End If
            End If

            ' Validation runs after the dataset update whether or not the line changed, so the id
            ' checks always see the current line.
            ValidateCanIds(True)
            ValidateCanIdFields(True)

            RefreshCanIdColors()

            RefreshAppLineSettings(OldLineValue)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors UpdateCanFdVisibility for the kernel controls, using the Line_Kernel, BitRate_Kernel
    ''' and Applied_BitRate_Kernel columns. It validates with ValidateEcuCanId and ValidatePcCanId
    ''' and calls UpdateKernelComboState before passing the previous kernel line value to
    ''' RefreshKernelLineSettings.
    ''' </summary>
    Public Sub UpdateKernelLineSettings()
        If (DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False) Then Exit Sub

        Dim LineType As String
        If (Line_Kernel.SelectedIndex >= 0) Then
            Select Case Line_Kernel.SelectedIndex
                Case 0 : LineType = LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.CAN)
                Case 1 : LineType = LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.K)
                Case 2 : LineType = LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.LIN)
                Case 3 : LineType = LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.None)
                Case Else : LineType = LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.CAN)
            End Select

            Select Case LineType
                Case LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.None)
                    LabelIndcanbaseLabel_ECU_PC_K.Text = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                    LabelIndcanbaseLabel_PC_ECU_K.Text = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")

                    LabelBitrateKernel.Visible = True
                    BitRate_Kernel.Visible = True

                    LabelDataBitrate_Kernel.Visible = True
                    DataBitRate_Kernel.Visible = True
                    ' The data bitrate row is shown only for None, and gets the same height as the
                    ' kernel bitrate row.
                    LineBitrateIdLayout_Kernel.RowStyles(3).Height = LineBitrateIdLayout_Kernel.RowStyles(2).Height

                    LayoutExtendedID_Kernel.Visible = True
                    If CANFRAMEFORMATLIST_KER.SelectedIndex < 0 Then CANFRAMEFORMATLIST_KER.SelectedIndex = 0

                Case LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.CAN)
                    LabelIndcanbaseLabel_ECU_PC_K.Text = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                    LabelIndcanbaseLabel_PC_ECU_K.Text = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")

                    LabelBitrateKernel.Visible = True
                    BitRate_Kernel.Visible = True

                    LabelDataBitrate_Kernel.Visible = False
                    DataBitRate_Kernel.Visible = False
                    LineBitrateIdLayout_Kernel.RowStyles(3).Height = 0

                    LayoutExtendedID_Kernel.Visible = True
                    If CANFRAMEFORMATLIST_KER.SelectedIndex < 0 Then CANFRAMEFORMATLIST_KER.SelectedIndex = 0

                Case LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.K)
                    ' As on the application side, kernel bitrate index 4 is moved to index 3 when
                    ' the K line is chosen.
                    If BitRate_Kernel.SelectedIndex = 4 Then BitRate_Kernel.SelectedIndex = 3

                    LabelIndcanbaseLabel_ECU_PC_K.Text = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_M_KBASEADDRESS_ECUTOPC")
                    LabelIndcanbaseLabel_PC_ECU_K.Text = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_M_KBASEADDRESS_PCTOECU")

                    LabelBitrateKernel.Visible = True
                    BitRate_Kernel.Visible = True

                    LabelDataBitrate_Kernel.Visible = False
                    DataBitRate_Kernel.Visible = False
                    LineBitrateIdLayout_Kernel.RowStyles(3).Height = 0

                    ' K and LIN reset the kernel frame format to index 0 and hide its extended-ID
                    ' layout.
                    CANFRAMEFORMATLIST_KER.SelectedIndex = 0

                    LayoutExtendedID_Kernel.Visible = False

                Case LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LandaVik.LorneNex.CommunicationLineType.LIN)
                    LabelIndcanbaseLabel_ECU_PC_K.Text = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_ECUTOPC")
                    LabelIndcanbaseLabel_PC_ECU_K.Text = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_M_CANBASEADDRESS_PCTOECU")

                    LabelBitrateKernel.Visible = False
                    BitRate_Kernel.Visible = False

                    LabelDataBitrate_Kernel.Visible = False
                    DataBitRate_Kernel.Visible = False
                    LineBitrateIdLayout_Kernel.RowStyles(3).Height = 0

                    CANFRAMEFORMATLIST_KER.SelectedIndex = 0

                    LayoutExtendedID_Kernel.Visible = False

            End Select

            ' If the table has no Line_Kernel column, this stays empty and the dataset is not
            ' written.
            Dim OldLineValue As String = ""

            If (DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Columns.Contains("Line_Kernel") = True) Then
                OldLineValue = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Line_Kernel")

                ' The row is written only when the kernel line really differs from the stored one,
                ' and Applied_BitRate_Kernel is refreshed from BitRate_Kernel at the same time.
                If (CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Line_Kernel")) <> LineType) Then
                    DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Line_Kernel") = LineType
                    DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("Applied_BitRate_Kernel") = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CommunicationLineSettings").Rows(0).Item("BitRate_Kernel")
                    DeviceContext.ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()
                    DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
                End If
            End If

            ValidateEcuCanId(True)
            ValidatePcCanId(True)

            RefreshCanIdColors()

            ' UpdateKernelComboState runs after the CAN ids are validated and coloured and before
            ' the kernel line settings are refreshed.
            UpdateKernelComboState()

            RefreshKernelLineSettings(OldLineValue)
        End If
    End Sub

    ''' <summary>
    ''' Handles the application frame format. Index 1 means extended and index 0, any other index or
    ''' no selection means not extended. Switching to extended asks for an 18-bit value and ORs it,
    ''' shifted left by 11, into both application base CAN ids. Switching back keeps only their low
    ''' 11 bits. The flag is stored in row 0 of the CAN_Id table, and the device is then marked as
    ''' changed.
    ''' </summary>
    Public Sub UpdateAppExtendedIdFormat()
        If (DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False) Then Exit Sub

        Dim ExtendedCanIdFlag As Boolean = False
        If (CANFRAMEFORMATLIST_APP.SelectedIndex >= 0) Then

            Select Case CANFRAMEFORMATLIST_APP.SelectedIndex
                Case 0 : ExtendedCanIdFlag = False
                Case 1 : ExtendedCanIdFlag = True
                Case Else : ExtendedCanIdFlag = False
            End Select

        End If

        ' Leaving when the flag already matches the stored one keeps both ids from being masked or
        ' ORed a second time. It also means selecting the same format again marks nothing as
        ' changed.
        If ExtendedCanIdFlag = CBool(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id").Rows(0).Item("App_Extended_CAN_Id_Flag")) Then Exit Sub

        If ExtendedCanIdFlag = True Then
            ' The text form is parsed by ValTollerante_BinEsaDecSeparatori. It serves both as the
            ' value first shown in the dialog and as the upper limit checked below: 0x3FFFF
            ' (262143) is the largest 18-bit value.
            Dim RangeText As String = "0x3FFFF"
            Dim RangeValue() As String = {}
            Dim InputBase_b18 As Integer = ValTollerante_BinEsaDecSeparatori(RangeText)
            Dim InputBase_CANId As Integer = ValTollerante_BinEsaDecSeparatori(CanIDBaseToEcu_App.Text)
            Dim Input_b18 As Integer

            Dim DialogRes As DialogResult
            ' Repeats the FrmBits dialog until it returns a value from 0 to 0x3FFFF or the user
            ' cancels. Each round shows the last value entered.
            Do
                Using Frm As New IxdeLio.FrmBits(InputBase_b18, InputBase_CANId)
                DialogRes = Frm.ShowDialog(SharedVars.CurrentForm)
                ' Cancelling resets the combo to the non-extended format and leaves the dataset
                ' and both id boxes unchanged.
                If DialogRes = Windows.Forms.DialogResult.Cancel Then
                    CANFRAMEFORMATLIST_APP.SelectedIndex = 0
                    Exit Sub
                End If
                InputBase_b18 = Frm.Get_b18()
                Try
                    Input_b18 = InputBase_b18
                    If Input_b18 >= 0 And Input_b18 <= ValTollerante_BinEsaDecSeparatori("0x3FFFF") Then Exit Do
                Catch ex As Exception
                    SuperDebugPrintError(ex.Message)
                End Try
                End Using
            Loop

            '18/06/2007 - Salvataggio in .rCF del bit b18 dell'Extended CAN Id -
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id").Rows(0).Item("App_Extended_CAN_Id_Flag") = ExtendedCanIdFlag
            ' The 18 bits move above the 11-bit base id, so the result can take up to 29 bits. For
            ' example, b18 0x5 gives 0x2800, and ORed with an ECU id of 0x123 it gives 0x2923. The
            ' largest value, 0x3FFFF, gives 0x1FFFF800, which still fits in an Integer.
            Dim b18_Bit_Mask As Integer = Input_b18 << 11
            Dim InputBase_CANId_Plus_b18 As Integer = CInt(ValTollerante_BinEsaDecSeparatori(CanIDBaseToEcu_App.Text)) Or b18_Bit_Mask
            CanIDBaseToEcu_App.Text = "0x" & Hex(InputBase_CANId_Plus_b18)
            ' Each id is written back as "0x" text, both in the box and through SetCanIdValue, so
            ' the box and the dataset hold the same string.
            DeviceCalibration.CalibrationImporter.SetCanIdValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, DeviceCalibration.CalibrationImporter.CanIdKind.App_PhysicalCanIdToEcu, CanIDBaseToEcu_App.Text)

            ' The PC-bound id gets the same mask as the ECU-bound one, so both share the same
            ' upper 18 bits.
            InputBase_CANId_Plus_b18 = CInt(ValTollerante_BinEsaDecSeparatori(CanIDBaseToPC_App.Text)) Or b18_Bit_Mask
            CanIDBaseToPC_App.Text = "0x" & Hex(InputBase_CANId_Plus_b18)
            DeviceCalibration.CalibrationImporter.SetCanIdValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, DeviceCalibration.CalibrationImporter.CanIdKind.App_PhysicalCanIdToPc, CanIDBaseToPC_App.Text)

        Else
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CAN_Id").Rows(0).Item("App_Extended_CAN_Id_Flag") = ExtendedCanIdFlag

            ' Masking with 0x7FF keeps only the low 11 bits. For example, 0x2923 And 0x7FF gives
            ' back 0x123, so any bits ORed in above are dropped.
            Dim InputBase_b18 As Integer = CInt(ValTollerante_BinEsaDecSeparatori(CanIDBaseToEcu_App.Text)) And &H7FF
            CanIDBaseToEcu_App.Text = "0x" & Hex(InputBase_b18)
            DeviceCalibration.CalibrationImporter.SetCanIdValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, DeviceCalibration.CalibrationImporter.CanIdKind.App_PhysicalCanIdToEcu, CanIDBaseToEcu_App.Text)

            InputBase_b18 = CInt(ValTollerante_BinEsaDecSeparatori(CanIDBaseToPC_App.Text)) And &H7FF
            CanIDBaseToPC_App.Text = "0x" & Hex(InputBase_b18)
            DeviceCalibration.CalibrationImporter.SetCanIdValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, DeviceCalibration.CalibrationImporter.CanIdKind.App_PhysicalCanIdToPc, CanIDBaseToPC_App.Text)

        End If

        ' The device properties are refreshed after both ids are saved and before CanAdrBox reads
        ' AskBaseCANId_Application_IDEFI from DevIDVAR.
        DeviceContext.ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()

        ' Shows the value in decimal and then in hex, e.g. "291 (0x123)". Trim removes the leading
        ' space that Str adds to a positive number.
        CanAdrBox.Text = Trim(Str(DeviceContext.ActiveDevice.CurrentDevice.DevIDVAR(DeviceContext.ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).AskBaseCANId_Application_IDEFI)) & " (0x" & Hex(DeviceContext.ActiveDevice.CurrentDevice.DevIDVAR(DeviceContext.ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).AskBaseCANId_Application_IDEFI) & ")"

        ' The ids are validated and recoloured only after they are rewritten and the device
        ' properties refreshed.
        ValidateCanIds(True)
        ValidateCanIdFields(True)
        RefreshCanIdColors()

        ValidateCanIds(True)
        ValidateCanIdFields(True)
        RefreshCanIdColors()

        ' These change flags are reached only when the format really changed and was not
        ' cancelled. "CAN_Id" is added on a new line to the running change text before
        ' UpdateChangeFlagAndRefresh is called.
        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
        DeviceContext.ActiveDevice.CurrentDevice.ModificaInizialeContenuto = True
        DeviceContext.ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string = DeviceContext.ActiveDevice.CurrentDevice.ModificaInizialeContenuto_string + vbCrLf & "CAN_Id"
        DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
    End Sub

End Class
End Namespace
