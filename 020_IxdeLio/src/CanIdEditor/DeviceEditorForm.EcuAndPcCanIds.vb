' Validates the ECU-side and PC-side CAN identifiers typed into the kernel fields of the device
' editor, and also holds the form's related handlers. Both validators read the kernel line type
' and compare the typed value with the stored calibration value, showing blue text when they
' differ. They then apply the range rules for that line type and paint each box white or red, and
' a shared duplicate check turns both boxes red when they hold the same text. The rate and line
' highlighters compare the app and kernel settings and mark mismatches orange. The export menu
' items hide the form during a modal dialog, and RestoreFormAfterDialog restores it and refreshes
' calibration state.
Imports LandaVik.LorneNex
Imports LandaVik.StringModule
Imports GallaNor.CommonModuleAC
Imports GallaNor.EvneZa
Imports IxdeLio.Generico
Imports ECTDbClassLibrary.CymeTix
Imports ECTDbClassLibrary.ASAPExportModule

Imports DeviceContext.ActiveDevice
Imports Asap2ExportForms
Imports ElfSymbolValidation
Imports DeviceEditorControlRegistry.ControlRegistry
Imports DeviceCalibration

Namespace CanIdEditor
Partial Friend Class DeviceEditorForm
    Inherits Form

#Region "BTCOp01 elements"

    ''' <summary>
    ''' Checks CanIDBaseToEcu_Kernel against the rules of the kernel line type and sets its colours.
    ''' Only the ISO-TP/J1939 line types and CCP over 11-bit CAN are handled; any other type leaves
    ''' both boxes as they are. Pass e = False to skip RefreshCanIdColors when the caller refreshes
    ''' on its own.
    ''' </summary>
    Public Sub ValidateEcuCanId(Optional ByVal e As Boolean = True)

        Dim LineType As String
        Dim myValue As String
        Dim myValueInt As Integer
        Dim ValidSpecificECUCoded As Boolean
        Dim ECUCodedDbl As Double, ECUCodedStr As String
        Dim LL_Val As Integer

        LineType = SharedVars.JalvaNoObj.GetLine_Kernel(CurrentDevice.DeviceDataSet)

        If LineType = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.ISOTP11b29bAddress) OrElse _
           LineType = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.ISOTP11b29xAddress) OrElse _
           LineType = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.J1939_29) Then


            ' 'CUSTOMER' PART CAN ADDRESS VALIDATION
            ECUCodedStr = CalibrationImporter.GetCanIdValue(CurrentDevice.DeviceDataSet, CalibrationImporter.CanIdKind.Local_Can_Id)
            ' The stored Local_Can_Id and the typed text go through the same tolerant parser, so
            ' they are compared as numbers, not as text. Blue text marks a typed value that
            ' differs from the stored one, and black marks a match.
            ECUCodedDbl = ValTollerante_BinEsaDecSeparatori(ECUCodedStr, False)
            If ECUCodedDbl <> ValTollerante_BinEsaDecSeparatori(CanIDBaseToEcu_Kernel.Text, False) Then CanIDBaseToEcu_Kernel.ForeColor = Color.Blue Else CanIDBaseToEcu_Kernel.ForeColor = Color.Black
            myValue = CanIDBaseToEcu_Kernel.Text

            ' Starts True so that only a failed rule clears it. If the text fails ValidEsa0x, the
            ' flag stays True here, but the ValidEsa0x test before painting still turns the box
            ' red.
            ValidSpecificECUCoded = True

            If ValidEsa0x(myValue) Then
                ' The length limit is tested before conversion. For example, "0x1FFFFFFF" (10
                ' characters) passes, while "0x100000000" (11 characters) is rejected.
                If Len(myValue) > 10 Then
                    ValidSpecificECUCoded = False
                Else
                    myValueInt = ValEsa(myValue)
                    ' Zero and any negative result from ValEsa are rejected as an ECU identifier.
                    ValidSpecificECUCoded = (myValueInt > 0)


                    If ValidSpecificECUCoded Then

                        ' The expected width starts at 11 bits and becomes 29 in extended mode.
                        ' The ISO-TP case below accepts any value when the width is 29.
                        Dim xDefaultExpectedL As Integer = 11
                        If CurrentDevice.DevIDVAR(CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).Kernel_Extended_CAN_Id_Flag Then
                            ' In extended mode, EstrapolaDatiDaIdEstesoSingolo splits the value
                            ' into LL_Val and the shared field _extendedCanIdCode. That second
                            ' part must fit in 18 bits (262143 = 2^18 − 1); otherwise the
                            ' line-type checks are skipped and the box ends red.
                            EstrapolaDatiDaIdEstesoSingolo(myValueInt, LL_Val, _extendedCanIdCode)
                            ValidSpecificECUCoded = (_extendedCanIdCode <= 262143)
                            xDefaultExpectedL = 29
                        Else
                            ' Without extended IDs, the line-type ranges test the whole value.
                            LL_Val = myValueInt
                        End If

                        ' The line type is read again here instead of reusing LineType. ISO-TP
                        ' types need LL_Val within 0..65535 unless the width is 29. J1939_29
                        ' always needs 0..65535, and CCP needs 0..255.
                        If ValidSpecificECUCoded Then

                            'GESTIONE ESPLICITA 
                            Select Case SharedVars.JalvaNoObj.GetLine_Kernel(CurrentDevice.DeviceDataSet)
                                ' Example: a non-extended 0x7E0 gives LL_Val 2016, which is inside
                                ' 0..65535, so the value stays valid. With extended IDs the result
                                ' is True whatever LL_Val is.
                                Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.ISOTP11b29bAddress), _
                                     CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.ISOTP11b29xAddress)
                                    'Strutturalmente in sè conforme allo standard SAE J1939
                                    ValidSpecificECUCoded = ((xDefaultExpectedL = 29) Or (LL_Val >= 0 And LL_Val <= 65535))
                                ' For J1939_29 the 16-bit limit on LL_Val applies even when
                                ' extended IDs are on.
                                Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.J1939_29)
                                    ' Strutturalmente in sè conforme SAE J1939
                                    ValidSpecificECUCoded = (LL_Val >= 0 And LL_Val <= 65535)
                                Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.CCP_over_CAN_11b)
                                    ValidSpecificECUCoded = (LL_Val >= 0 And LL_Val <= 255)
                                Case Else
                                    'NESSUNA VERIFICA AULTERIORE
                            End Select

                        End If

                    End If
                End If
            End If

            ' Duplicate check: texts that are equal after Trim and ToUpper, such as "0x7e0 " and
            ' "0X7E0", paint both boxes red. This method only ever sets the PC box to red;
            ' ValidatePcCanId is what paints it white again.
            If CanIDBaseToEcu_Kernel.Text.Trim.ToUpper = CanIDBaseToPC_Kernel.Text.Trim.ToUpper Then
                CanIDBaseToEcu_Kernel.BackColor = Color.Red
                CanIDBaseToPC_Kernel.BackColor = Color.Red
                ValidSpecificECUCoded = False
            End If


            ' The syntax test is repeated here because ValidSpecificECUCoded stays True when the
            ' text failed ValidEsa0x above. Any exception while setting the colour is logged, and
            ' the box is painted red instead.
            If ValidEsa0x(CanIDBaseToEcu_Kernel.Text) And ValidSpecificECUCoded Then
                Try
                    CanIDBaseToEcu_Kernel.BackColor = Color.White
                Catch ex As Exception
                    SuperDebugPrintError(ex.Message)
                    CanIDBaseToEcu_Kernel.BackColor = Color.Red
                End Try
            Else
                CanIDBaseToEcu_Kernel.BackColor = Color.Red
            End If

        ElseIf LineType = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.CCP_over_CAN_11b) Then

            ' 'CUSTOMER' PART CAN ADDRESS VALIDATION

            ECUCodedStr = CalibrationImporter.GetCanIdValue(CurrentDevice.DeviceDataSet, CalibrationImporter.CanIdKind.Local_Can_Id)
            ECUCodedDbl = ValTollerante_BinEsaDecSeparatori(ECUCodedStr, False)
            If ECUCodedDbl <> ValTollerante_BinEsaDecSeparatori(CanIDBaseToEcu_Kernel.Text, False) Then CanIDBaseToEcu_Kernel.ForeColor = Color.Blue Else CanIDBaseToEcu_Kernel.ForeColor = Color.Black

            myValue = CanIDBaseToEcu_Kernel.Text

            ValidSpecificECUCoded = True

            If ValidEsa0x(myValue) Then
                ' The CCP line allows at most 4 characters, such as "0xFF", and a value from 1 to
                ' 255. Zero is rejected.
                If Len(myValue) > 4 Then
                    ValidSpecificECUCoded = False
                Else
                    myValueInt = ValEsa(myValue)
                    ValidSpecificECUCoded = (myValueInt > 0 And myValueInt <= 255)
                End If
            Else
                ' Unlike the ISO-TP branch, bad syntax clears the flag directly here.
                ValidSpecificECUCoded = False
            End If

            If CanIDBaseToEcu_Kernel.Text.Trim.ToUpper = CanIDBaseToPC_Kernel.Text.Trim.ToUpper Then
                CanIDBaseToEcu_Kernel.BackColor = Color.Red
                CanIDBaseToPC_Kernel.BackColor = Color.Red
                ValidSpecificECUCoded = False
            End If

            If ValidEsa0x(CanIDBaseToEcu_Kernel.Text) And ValidSpecificECUCoded Then
                CanIDBaseToEcu_Kernel.BackColor = Color.White
            Else
                CanIDBaseToEcu_Kernel.BackColor = Color.Red
            End If
        End If

        ' RefreshCanIdColors runs only after every colour above has been set.
        If e Then
            RefreshCanIdColors()
        End If

    End Sub

    ''' <summary>
    ''' Checks CanIDBaseToPC_Kernel for the same line types as ValidateEcuCanId, comparing it with
    ''' the stored End_To_End_Destination_Id. Unlike the ECU side, there is no length limit and zero
    ''' is accepted; the width bound below limits the value instead.
    ''' </summary>
    Public Sub ValidatePcCanId(Optional ByVal e As Boolean = True)
        Dim MyValueInt As Integer
        Dim ECUCodedDbl As Double, ECUCodedStr As String

        Dim LineType As String = SharedVars.JalvaNoObj.GetLine_Kernel(CurrentDevice.DeviceDataSet)

        If LineType = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.ISOTP11b29bAddress) OrElse _
           LineType = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.ISOTP11b29xAddress) OrElse _
           LineType = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.J1939_29) Then

            ' 'PC' PART CAN ADDRESS VALIDATION
            ECUCodedStr = CalibrationImporter.GetCanIdValue(CurrentDevice.DeviceDataSet, CalibrationImporter.CanIdKind.End_To_End_Destination_Id)
            ECUCodedDbl = ValTollerante_BinEsaDecSeparatori(ECUCodedStr, False)
            If ECUCodedDbl <> ValTollerante_BinEsaDecSeparatori(CanIDBaseToPC_Kernel.Text, False) Then CanIDBaseToPC_Kernel.ForeColor = Color.Blue Else CanIDBaseToPC_Kernel.ForeColor = Color.Black

            If ValidEsa0x(CanIDBaseToPC_Kernel.Text) Then
                Try
                    Dim MyValue As String = CanIDBaseToPC_Kernel.Text
                    ' The text is parsed into a Double and then narrowed to Integer. A value too
                    ' large for Integer throws, and the Catch turns that into a red box.
                    Dim MyValueDbl As Double = ValTollerante_BinEsaDecSeparatori(MyValue, False)
                    MyValueInt = MyValueDbl

                    Dim ValidSpecificECUGlobalCoded As Boolean = True

                    Dim LL As Integer


                    If CurrentDevice.DevIDVAR(CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).Kernel_Extended_CAN_Id_Flag Then
                        ' In extended mode, the second output of the split goes into the shared
                        ' field _errorCount. It is checked against 262143, just as
                        ' _extendedCanIdCode is on the ECU side.
                        EstrapolaDatiDaIdEstesoSingolo(MyValueInt, LL, _errorCount)
                        'GESTIONE ESPLICITA 
                        ValidSpecificECUGlobalCoded = _errorCount <= 262143
                    Else
                        LL = MyValueInt
                    End If
                    Dim xDefaultExpectedLVal As Integer = 11
                    ' This is the bit width used by the final bound: 11 normally and 29 in
                    ' extended mode.
                    If CurrentDevice.DevIDVAR(CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).Kernel_Extended_CAN_Id_Flag Then xDefaultExpectedLVal = 29


                    ' Same line-type ranges as the ECU side. ISO-TP accepts anything at 29 bits
                    ' and otherwise needs 0..65535; J1939_29 always needs 0..65535, and CCP needs
                    ' 0..255.
                    If ValidSpecificECUGlobalCoded Then

                        'GESTIONE ESPLICITA 
                        Select Case SharedVars.JalvaNoObj.GetLine_Kernel(CurrentDevice.DeviceDataSet)
                            Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.ISOTP11b29bAddress), _
                                 CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.ISOTP11b29xAddress)
                                'Strutturalmente in sè conforme allo standard SAE J1939
                                ValidSpecificECUGlobalCoded = (xDefaultExpectedLVal = 29 Or (LL >= 0 And LL <= 65535))
                            Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.J1939_29)
                                ' Strutturalmente in sè conforme SAE J1939
                                ValidSpecificECUGlobalCoded = (LL >= 0 And LL <= 65535)
                            Case CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.CCP_over_CAN_11b)
                                ValidSpecificECUGlobalCoded = (LL >= 0 And LL <= 255)
                            Case Else
                                'NESSUNA VERIFICA AULTERIORE
                        End Select

                    End If


                    ' The value must also be below 2^width. For 11 bits, 0x7FF = 2047 is white,
                    ' while 0x800 = 2048 equals 2^11 and is red. The 29-bit limit is 536870912.
                    If (Not ValidSpecificECUGlobalCoded) Or MyValueInt >= (2 ^ CDbl(xDefaultExpectedLVal)) Then
                        CanIDBaseToPC_Kernel.BackColor = Color.Red
                    Else
                        CanIDBaseToPC_Kernel.BackColor = Color.White
                    End If

                Catch ex As Exception
                    SuperDebugPrintError(ex.Message)
                    CanIDBaseToPC_Kernel.BackColor = Color.Red
                End Try

                ' The duplicate check runs after the Try, so it can override a white result. It
                ' only sets red and never clears the ECU box.
                If CanIDBaseToEcu_Kernel.Text.Trim.ToUpper = CanIDBaseToPC_Kernel.Text.Trim.ToUpper Then
                    CanIDBaseToEcu_Kernel.BackColor = Color.Red
                    CanIDBaseToPC_Kernel.BackColor = Color.Red
                End If

            Else
                ' Text that fails ValidEsa0x is painted red without parsing, and the duplicate
                ' check is skipped.
                CanIDBaseToPC_Kernel.BackColor = Color.Red
            End If

        ElseIf LineType = CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.CCP_over_CAN_11b) Then

            ' 'PC' PART CAN ADDRESS VALIDATION
            ECUCodedStr = CalibrationImporter.GetCanIdValue(CurrentDevice.DeviceDataSet, CalibrationImporter.CanIdKind.End_To_End_Destination_Id)
            ECUCodedDbl = ValTollerante_BinEsaDecSeparatori(ECUCodedStr, False)
            If ECUCodedDbl <> ValTollerante_BinEsaDecSeparatori(CanIDBaseToPC_Kernel.Text, False) Then CanIDBaseToPC_Kernel.ForeColor = Color.Blue Else CanIDBaseToPC_Kernel.ForeColor = Color.Black

            If ValidEsa0x(CanIDBaseToPC_Kernel.Text) Then
                Try
                    Dim MyValue As String = CanIDBaseToPC_Kernel.Text
                    Dim MyValueDbl As Double = ValTollerante_BinEsaDecSeparatori(MyValue, False)
                    MyValueInt = MyValueDbl
                    ' The CCP PC identifier must be within 0..255 inclusive, so unlike the ECU
                    ' side, 0 passes. For example, 0x100 = 256 is red.
                    If MyValueInt < 0 Or MyValueInt > 255 Then
                        CanIDBaseToPC_Kernel.BackColor = Color.Red
                    Else
                        CanIDBaseToPC_Kernel.BackColor = Color.White
                    End If

                Catch ex As Exception
                    SuperDebugPrintError(ex.Message)
                    CanIDBaseToPC_Kernel.BackColor = Color.Red
                End Try

                If CanIDBaseToEcu_Kernel.Text.Trim.ToUpper = CanIDBaseToPC_Kernel.Text.Trim.ToUpper Then
                    CanIDBaseToEcu_Kernel.BackColor = Color.Red
                    CanIDBaseToPC_Kernel.BackColor = Color.Red
                End If

            Else
                CanIDBaseToPC_Kernel.BackColor = Color.Red
            End If

        End If

        If e Then
            RefreshCanIdColors()
        End If

    End Sub


    ''' <summary>
    ''' Rates are compared only when App and Kernel show the same line text; with different lines,
    ''' all four rate boxes are reset to white. With equal lines, a differing nominal rate or data
    ''' rate marks its pair orange.
    ''' </summary>
    Public Sub HighlightDifferingRates()

        If Line_App.Text <> Line_Kernel.Text Then

            BitRate_App.BackColor = Color.White
            BitRate_Kernel.BackColor = Color.White

            DataBitRate_App.BackColor = Color.White
            DataBitRate_Kernel.BackColor = Color.White


        Else

            If BitRate_App.Text <> BitRate_Kernel.Text Then
                BitRate_App.BackColor = Color.Orange
                BitRate_Kernel.BackColor = Color.Orange
            Else
                BitRate_App.BackColor = Color.White
                BitRate_Kernel.BackColor = Color.White
            End If

            If DataBitRate_App.Text <> DataBitRate_Kernel.Text Then
                DataBitRate_App.BackColor = Color.Orange
                DataBitRate_Kernel.BackColor = Color.Orange
            Else
                DataBitRate_App.BackColor = Color.White
                DataBitRate_Kernel.BackColor = Color.White
            End If

        End If

    End Sub


    ''' <summary>
    ''' Marks Line_App and Line_Kernel orange when their texts differ and white when they are equal.
    ''' </summary>
    Public Sub HighlightDifferingLines()

        If Line_App.Text <> Line_Kernel.Text Then

            Line_App.BackColor = Color.Orange
            Line_Kernel.BackColor = Color.Orange

        Else

            Line_App.BackColor = Color.White
            Line_Kernel.BackColor = Color.White

        End If

    End Sub

#End Region ' Of BTCOp01 elements



    Private Sub MSBLSB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MSBLSB.CheckedChanged
    End Sub

    ''' <summary>
    ''' Changing the application frame format re-applies the extended-ID format at once. The kernel
    ''' list below does the same through ApplyKernelCanFrameFormat.
    ''' </summary>
    Private Sub CANFRAMEFORMATLIST_APP_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CANFRAMEFORMATLIST_APP.SelectedIndexChanged
        UpdateAppExtendedIdFormat()
    End Sub

    Private Sub CANFRAMEFORMATLIST_KER_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CANFRAMEFORMATLIST_KER.SelectedIndexChanged
        ApplyKernelCanFrameFormat()
    End Sub

    ''' <summary>
    ''' Opens the ASAP2 export only when CheckIfSubGroupsNamesAreUnique passes. Otherwise it reports
    ''' the conflicting subgroups and returns without showing the export dialog.
    ''' </summary>
    Private Sub ASAP2ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ASAP2ToolStripMenuItem.Click

        Dim SubGroupsWithDuplicateName As New List(Of IncompatibleDuplicateSubGroupIDClass)
        If CheckIfSubGroupsNamesAreUnique(SharedVars.extern_UltimoIndicelingua, CurrentDevice, SubGroupsWithDuplicateName) = False Then
            ' One array element is reused for three reports: subgroups whose referenced variable
            ' lists differ, those whose descendants differ, and those whose labels differ. They
            ' are passed to Filtered_Gestione_MsgBox with 86, 87 and 88. Each list is reset before
            ' it is built, is shown only if non-empty, and has one "NAME (FullGroupID)" line per
            ' subgroup.
            Dim messages(0 To 0) As String
            messages(0) = ""
            For Each x In SubGroupsWithDuplicateName
                If x.EqualReferencedVariableLists = False Then
                    messages(0) &= x.SubGroupNamePartUpperName & " " & "(" & x.FullGroupID & ")" & Environment.NewLine
                End If
            Next
            If Not messages(0) = "" Then
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 86, messages)
            End If

            messages(0) = ""
            For Each x In SubGroupsWithDuplicateName
                If x.EqualDescendents = False Then
                    messages(0) &= x.SubGroupNamePartUpperName & " " & "(" & x.FullGroupID & ")" & Environment.NewLine
                End If
            Next
            If Not messages(0) = "" Then
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 87, messages)
            End If

            messages(0) = ""
            For Each x In SubGroupsWithDuplicateName
                If x.EqualLabels = False Then
                    messages(0) &= x.SubGroupNamePartUpperName & " " & "(" & x.FullGroupID & ")" & Environment.NewLine
                End If
            Next
            If Not messages(0) = "" Then
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 88, messages)
            End If

            ' The export is aborted even when none of the three lists produced any text.
            Return
        End If

        ' The form is hidden and disabled before the modal dialog opens. It comes back through
        ' RestoreFormAfterDialog when the dialog raises SaveFEOKForm, because no code after
        ' ShowDialog restores it.
        Me.Enabled = False
        Me.Visible = False
        Dim sf As New ExportForm(DialogKind.Output_ASAPXml)
        AddHandler sf.SaveFEOKForm, AddressOf RestoreFormAfterDialog
        sf.ShowDialog(SharedVars.CurrentForm)
        Return

    End Sub

    ''' <summary>
    ''' Uses the same hide, show-modal and restore sequence as the ASAP2 export, but for HTML output
    ''' and without the subgroup name check.
    ''' </summary>
    Private Sub HTMLToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HTMLToolStripMenuItem.Click

        Me.Enabled = False
        Me.Visible = False
        Dim sf As New ExportForm(DialogKind.Output_html)
        AddHandler sf.SaveFEOKForm, AddressOf RestoreFormAfterDialog
        sf.ShowDialog(SharedVars.CurrentForm)
        Return

    End Sub

    ''' <summary>
    ''' Handles the export dialog's SaveFEOKForm event. It first shows and re-enables the form, then
    ''' has CalibrationImporter update its change flag, reload channel details and reapply the
    ''' context flag, and finally resets the icon.
    ''' </summary>
    Private Sub RestoreFormAfterDialog()
        Me.Visible = True
        Me.Enabled = True
        CalibrationImporter.UpdateChangeFlagAndRefresh()
        CalibrationImporter.LoadChannelDetails()
        CalibrationImporter.ApplyContextSensitiveFlag()

        Me.Icon = My.Resources.memory

    End Sub

    ''' <summary>
    ''' Keeps the session flag in step with the checkbox. Nothing happens until the device database
    ''' file is open and checked, so toggles made before then leave the flag unchanged.
    ''' </summary>
    Private Sub OnValidationToggled(sender As Object, e As EventArgs) Handles AutomaticValidationIsEnabledDuringCurrentSession.CheckedChanged

        If CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Return

        Dim dT As Date
        ' Acts only when the checkbox differs from the flag, so a repeated event with the same
        ' state does nothing. ELF validation runs only when the flag switches to enabled, not when
        ' it is turned off.
        If Not SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag = AutomaticValidationIsEnabledDuringCurrentSession.Checked Then
            SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag = AutomaticValidationIsEnabledDuringCurrentSession.Checked
            If SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag Then
                ' GetCompletoELFESTNameAndData supplies the path that is handed to
                ' ElfValidationWorkflow.RunWithControlsDisabled.
                Dim path As String = CurrentDevice.GetCompletoELFESTNameAndData(dT)
                Dim useful As Boolean = False
                ElfValidationWorkflow.RunWithControlsDisabled(path, False, "", useful)
            End If
        End If

    End Sub
End Class
End Namespace
