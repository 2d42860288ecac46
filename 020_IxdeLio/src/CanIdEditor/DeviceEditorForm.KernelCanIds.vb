' Edits the base CAN identifiers of the device kernel, for both the ECU and PC side, and the ECU
' id of the application, all held in the active device's dataset. Each kernel box follows one
' cycle: its TextChanged handler colours the text blue when it differs from the stored value, and
' colours the background red when the text fails validation. On LostFocus or Enter, a commit
' method writes the text only if it differs and the background is still white, then reloads the
' stored value into the box. Validity depends on the kernel's extended-id flag and its
' communication line type. RefreshCanIdColors runs after every change and can only turn the
' application boxes red.
Imports GallaNor
Imports LandaVik


Namespace CanIdEditor
Partial Friend Class DeviceEditorForm
    Inherits Form


#Region "Properties"
#End Region


#Region "Methods"
    ''' <summary>
    ''' Commits a pending application ECU id and reloads the box. The comparison uses the values
    ''' returned by StringModule.ValTollerante_BinEsaDecSeparatori, not the raw text, so two
    ''' spellings it maps to the same value count as unchanged and nothing is written.
    ''' </summary>
    Sub LoadAppCanIdFields()

        'VALUTO SE CI SONO MODIFICHE DA SALVARE SU VARIABILI
        If StringModule.ValTollerante_BinEsaDecSeparatori(DeviceCalibration.CalibrationImporter.GetCanIdValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, DeviceCalibration.CalibrationImporter.CanIdKind.EcuApp), False) <>
           StringModule.ValTollerante_BinEsaDecSeparatori(CanIDBaseToEcu_App.Text, False) Then
            ' Only a white background lets the value be written. A red entry is not saved, and its
            ' text is replaced below by the stored value.
            If CanIDBaseToEcu_App.BackColor = Color.White Then
                DeviceCalibration.CalibrationImporter.SetCanIdValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, DeviceCalibration.CalibrationImporter.CanIdKind.EcuApp, CanIDBaseToEcu_App.Text)
                ' Device properties are recomputed from the dataset before CanAdrBox reads
                ' AskBaseCANId_Application_IDEFI, so the label shows the new value in decimal with
                ' hex after it. For example, 2016 gives "2016 (0x7E0)", because Trim removes the
                ' leading space that Str adds.
                DeviceContext.ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()
                CanAdrBox.Text = Trim(Str(DeviceContext.ActiveDevice.CurrentDevice.DevIDVAR(DeviceContext.ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).AskBaseCANId_Application_IDEFI)) & " (0x" & Hex(DeviceContext.ActiveDevice.CurrentDevice.DevIDVAR(DeviceContext.ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).AskBaseCANId_Application_IDEFI) & ")"
                DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
            End If
        End If
        ' Colours are reset whether or not a save happened, and the validation calls below then
        ' re-evaluate the fields from the reloaded text.
        CanIDBaseToEcu_App.BackColor = Color.White
        CanIDBaseToEcu_App.ForeColor = Color.Black

        'VISUALIZZO IL VALORE SULLA TEXTBOX
        CanIDBaseToEcu_App.Text = DeviceCalibration.CalibrationImporter.GetCanIdValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, DeviceCalibration.CalibrationImporter.CanIdKind.EcuApp)


        ValidateCanIds(True)
        ValidateCanIdFields(True)

        'AGGIORNO COLORI ID BASE
        RefreshCanIdColors()


    End Sub 'LoadAppCanIdFields()


    ''' <summary>
    ''' Validates the kernel ECU id live while the user types. It gives visual feedback only and
    ''' never writes to the dataset.
    ''' </summary>
    Private Sub CanIDBaseToEcu_Kernel_TextChanged(sender As Object, e As EventArgs) Handles CanIDBaseToEcu_Kernel.TextChanged
        ' And evaluates both operands. The handler returns until the database is open and checked
        ' and _isInitialized is set, so text filled in during setup triggers no validation.
        If Not (DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked And _isInitialized) Then Return

        'VALUTO SE CI SONO MODIFICHE TEMPORANEE RISPETTO AL DB
        If StringModule.ValTollerante_BinEsaDecSeparatori(DeviceCalibration.CalibrationImporter.GetCanIdValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, DeviceCalibration.CalibrationImporter.CanIdKind.EcuKernel), False) <>
           StringModule.ValTollerante_BinEsaDecSeparatori(CanIDBaseToEcu_Kernel.Text, False) Then
            ' Blue text marks an edit not yet committed. Black means the typed value equals the
            ' stored one.
            CanIDBaseToEcu_Kernel.ForeColor = Color.Blue
        Else
            CanIDBaseToEcu_Kernel.ForeColor = Color.Black
        End If

        Dim CanIDBaseEcuInt As Integer
        Dim CanIdIdentifier As Integer

        'FACCIO CONTROLLO ESA implementati tutti i casi che rendono possibile il salvataggio
        If StringModule.ValidEsa0x(CanIDBaseToEcu_Kernel.Text) Then
            Try
                ' A value that does not fit in an Integer makes CInt throw, and the Catch below
                ' paints the box red.
                CanIDBaseEcuInt = CInt(StringModule.ValTollerante_BinEsaDecSeparatori(CanIDBaseToEcu_Kernel.Text, False))
                Dim ValidEcuId = True
                ' RangeMaxId is a bit count: the value must stay below 2^RangeMaxId, which is 2048
                ' for standard ids and 2^29 for extended ids.
                Dim RangeMaxId As Integer = 11 '11 bit, 2048
                If DeviceContext.ActiveDevice.CurrentDevice.DevIDVAR(DeviceContext.ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).Kernel_Extended_CAN_Id_Flag Then
                    ' For extended ids, the value is passed to
                    ' EvneZa.EstrapolaDatiDaIdEstesoSingolo together with CanIdIdentifier and the
                    ' shared field _extendedCanIdCode. The check that follows reads
                    ' _extendedCanIdCode, and the PC kernel handler writes the same field.
                    EvneZa.EstrapolaDatiDaIdEstesoSingolo(CanIDBaseEcuInt, CanIdIdentifier, _extendedCanIdCode)
                    ' 262143 is 2^18 − 1, so the code is accepted only if it fits in 18 bits.
                    ValidEcuId = _extendedCanIdCode <= 262143
                    RangeMaxId = 29

                Else
                    CanIdIdentifier = CanIDBaseEcuInt
                End If


                If ValidEcuId Then
                    ' The line type of the kernel narrows the identifier further. The range check
                    ' is skipped if the extended code already failed.
                    Select Case IxdeLio.Generico.SharedVars.JalvaNoObj.GetLine_Kernel(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet)
                        Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.OBD_ISO0_CH11), LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.OBD_ISO8_CH29)
                            ' Comparison binds tighter than Or, so this reads (RangeMaxId = 29) Or
                            ' (identifier in 0..65535). Extended ids pass unconditionally here.
                            ValidEcuId = RangeMaxId = 29 Or (CanIdIdentifier >= 0 And CanIdIdentifier <= 65535) 'hanno CH 16 BIT

                        Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.PWM_BMW)
                            ValidEcuId = CanIdIdentifier >= 0 And CanIdIdentifier <= 65535 'hanno CH 16 BIT

                        Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.J1850PWM)
                            ValidEcuId = CanIdIdentifier >= 0 And CanIdIdentifier <= 255  'hanno CH 8 BIT

                        ' Any other line type keeps the result of the extended check unchanged.
                        Case Else
                            'il residuo

                    End Select
                End If

                ' Not binds tighter than Or. Standard example: 0x7E0 = 2016 < 2048 gives white,
                ' while 0x800 = 2048 gives red. On J1850PWM, 300 is red even though it is below
                ' 2048.
                If Not ValidEcuId Or CanIDBaseEcuInt >= (2 ^ (RangeMaxId)) Then
                    CanIDBaseToEcu_Kernel.BackColor = Color.Red
                Else
                    CanIDBaseToEcu_Kernel.BackColor = Color.White
                End If
            Catch ex As Exception
                ' Any failure during conversion or checking is logged and treated as invalid, so a
                ' red box blocks the commit.
                CommonModuleAC.SuperDebugPrintError(ex.Message)
                CanIDBaseToEcu_Kernel.BackColor = Color.Red
            End Try
        Else
            ' Text rejected by StringModule.ValidEsa0x is marked red without being parsed.
            CanIDBaseToEcu_Kernel.BackColor = Color.Red
        End If


        ' Applied last, so the application-id checks can still override background colours.
        RefreshCanIdColors()


    End Sub


    ''' <summary>
    ''' Commits the kernel ECU id when the box loses focus, with the same guard as the TextChanged
    ''' handler.
    ''' </summary>
    Private Sub OnKernelEcuCanIdLeave(sender As Object, e As EventArgs) Handles CanIDBaseToEcu_Kernel.LostFocus
        If Not (DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked And _isInitialized) Then Return
        AggiornaStatoControlliCanIDBaseToEcu_ByUser()
    End Sub
    ''' <summary>
    ''' Only Enter commits. Other keys leave the edit pending.
    ''' </summary>
    Private Sub OnKernelEcuCanIdKeyDown(sender As Object, e As KeyEventArgs) Handles CanIDBaseToEcu_Kernel.KeyDown
        If Not (DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked And _isInitialized) Then Return
        If e.KeyCode = Keys.Enter Then AggiornaStatoControlliCanIDBaseToEcu_ByUser()
    End Sub
    ''' <summary>
    ''' Commits the kernel ECU id. It writes only when the parsed text differs from the stored value
    ''' and TextChanged has left the background white, then rebuilds device properties and flags the
    ''' change.
    ''' </summary>
    Sub AggiornaStatoControlliCanIDBaseToEcu_ByUser()

        'VALUTO SE CI SONO MODIFICHE DA SALVARE SU VARIABILI
        If StringModule.ValTollerante_BinEsaDecSeparatori(DeviceCalibration.CalibrationImporter.GetCanIdValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, DeviceCalibration.CalibrationImporter.CanIdKind.EcuKernel), False) <>
           StringModule.ValTollerante_BinEsaDecSeparatori(CanIDBaseToEcu_Kernel.Text, False) Then
            ' A red box is not saved, so invalid input is discarded when the stored value is
            ' reloaded below.
            If CanIDBaseToEcu_Kernel.BackColor = Color.White Then
                DeviceCalibration.CalibrationImporter.SetCanIdValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, DeviceCalibration.CalibrationImporter.CanIdKind.EcuKernel, CanIDBaseToEcu_Kernel.Text)

                'AGGIORNO TUTTO
                DeviceContext.ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()
                DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
            End If
        End If

        'VISUALIZZO IL VALORE DEFINITIVO SULLA TEXTBOX
        CanIDBaseToEcu_Kernel.BackColor = Color.White
        CanIDBaseToEcu_Kernel.ForeColor = Color.Black
        ' Reloading the stored, trimmed value raises TextChanged again when the text differs,
        ' which recomputes the colours from the saved value.
        CanIDBaseToEcu_Kernel.Text = DeviceCalibration.CalibrationImporter.GetCanIdValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, DeviceCalibration.CalibrationImporter.CanIdKind.EcuKernel).Trim


        ' Both sides are re-validated because a change on one kernel id can affect the other.
        ValidateEcuCanId(True)
        ValidatePcCanId(True)

        'AGGIORNO COLORI ID BASE
        RefreshCanIdColors()

        ValidateEcuCanId(True)
        ValidatePcCanId(True)
        RefreshCanIdColors()


    End Sub

    ''' <summary>
    ''' Can only paint the application ECU and PC boxes red, never back to white. Resetting to white
    ''' is left to the other methods.
    ''' </summary>
    Sub RefreshCanIdColors()
        Dim Protocollo_del_Device As String = IxdeLio.Generico.SharedVars.JalvaNoObj.GetLine_App(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet)
        If Protocollo_del_Device = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.OBD_ISO0_CH11) _
            OrElse Protocollo_del_Device = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.OBD_ISO8_CH29) _
            OrElse Protocollo_del_Device = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.PWM_BMW) Then

            ' Applies only when the application line is one of the three types above and the
            ' application uses extended ids.
            If DeviceContext.ActiveDevice.CurrentDevice.DevIDVAR(DeviceContext.ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).App_Extended_CAN_Id_Flag Then
                ' A mismatch between _currentAppCanId and _extendedCanIdPart marks both
                ' application boxes red together.
                If _currentAppCanId <> _extendedCanIdPart Then
                    CanIDBaseToEcu_App.BackColor = Color.Red
                    CanIDBaseToPC_App.BackColor = Color.Red
                End If
            End If
        ElseIf Protocollo_del_Device = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.J1850PWM) Then

        End If

        Dim Protocollo_del_Device_Kernel As String = IxdeLio.Generico.SharedVars.JalvaNoObj.GetLine_Kernel(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet)
        If Protocollo_del_Device_Kernel = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.OBD_ISO0_CH11) _
            OrElse Protocollo_del_Device_Kernel = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.OBD_ISO8_CH29) _
            OrElse Protocollo_del_Device_Kernel = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.PWM_BMW) Then

        ElseIf Protocollo_del_Device_Kernel = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.J1850PWM) Then

        End If

    End Sub


    ''' <summary>
    ''' Live validation of the kernel PC id, using the same rules as the ECU side. It reads the
    ''' kernel's extended flag and line type, and it overwrites the shared _extendedCanIdCode.
    ''' </summary>
    Private Sub CanIDBaseToPC_Kernel_TextChanged(sender As Object, e As EventArgs) Handles CanIDBaseToPC_Kernel.TextChanged
        If Not (DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked And _isInitialized) Then Return

        'VALUTO SE CI SONO MODIFICHE TEMPORANEE RISPETTO AL DB

        If StringModule.ValTollerante_BinEsaDecSeparatori(DeviceCalibration.CalibrationImporter.GetCanIdValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, DeviceCalibration.CalibrationImporter.CanIdKind.PcKernel), False) <>
           StringModule.ValTollerante_BinEsaDecSeparatori(CanIDBaseToPC_Kernel.Text, False) Then
            CanIDBaseToPC_Kernel.ForeColor = Color.Blue
        Else
            CanIDBaseToPC_Kernel.ForeColor = Color.Black
        End If

        'RISEGNO NUOVI COLORI ALLA DIPENDENZA DELLA VALIDITA' DEL CONTENUTO
        Dim CanIDBasePcInt As Integer
        Dim CanIdIdentifier As Integer
        If StringModule.ValidEsa0x(CanIDBaseToPC_Kernel.Text) Then
            Try
                CanIDBasePcInt = CInt(StringModule.ValTollerante_BinEsaDecSeparatori(CanIDBaseToPC_Kernel.Text, False))
                Dim ValidPcId = True
                Dim RangeMaxId As Integer = 11 '11 bit, 2048
                If DeviceContext.ActiveDevice.CurrentDevice.DevIDVAR(DeviceContext.ActiveDevice.CurrentDevice.DeviceKeyWithOrWithoutMultiDeviceId).Kernel_Extended_CAN_Id_Flag Then
                    EvneZa.EstrapolaDatiDaIdEstesoSingolo(CanIDBasePcInt, CanIdIdentifier, _extendedCanIdCode)
                    ValidPcId = _extendedCanIdCode <= 262143
                    RangeMaxId = 29
                Else
                    CanIdIdentifier = CanIDBasePcInt
                End If


                If ValidPcId Then
                    Select Case IxdeLio.Generico.SharedVars.JalvaNoObj.GetLine_Kernel(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet)
                        Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.OBD_ISO0_CH11), LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.OBD_ISO8_CH29)
                            ValidPcId = RangeMaxId = 29 Or (CanIdIdentifier >= 0 And CanIdIdentifier <= 65535)

                        Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.PWM_BMW)
                            ValidPcId = CanIdIdentifier >= 0 And CanIdIdentifier <= 65535 'hanno CH 16 BIT

                        Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.J1850PWM)
                            ValidPcId = CanIdIdentifier >= 0 And CanIdIdentifier <= 255  'hanno CH 8 BIT

                        Case Else
                            'il residuo

                    End Select
                End If

                ' Same limits as the ECU side. For example, extended 0x20000000 = 2^29 is red,
                ' while any lower value whose code fits in 18 bits is white.
                If Not ValidPcId Or CanIDBasePcInt >= (2 ^ (RangeMaxId)) Then
                    CanIDBaseToPC_Kernel.BackColor = Color.Red
                Else
                    CanIDBaseToPC_Kernel.BackColor = Color.White
                End If
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrintError(ex.Message)
                CanIDBaseToPC_Kernel.BackColor = Color.Red
            End Try
        Else
            CanIDBaseToPC_Kernel.BackColor = Color.Red
        End If

        RefreshCanIdColors()
    End Sub


    ''' <summary>
    ''' Commits the kernel PC id when the box loses focus.
    ''' </summary>
    Private Sub OnKernelPcCanIdLeave(sender As Object, e As EventArgs) Handles CanIDBaseToPC_Kernel.LostFocus
        If Not (DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked And _isInitialized) Then Return
        CommitKernelPcCanId()
    End Sub

    ''' <summary>
    ''' Only Enter commits the PC id.
    ''' </summary>
    Private Sub OnKernelPcCanIdKeyDown(sender As Object, e As KeyEventArgs) Handles CanIDBaseToPC_Kernel.KeyDown
        If Not (DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked And _isInitialized) Then Return
        If e.KeyCode = Keys.Enter Then CommitKernelPcCanId()
    End Sub
    ''' <summary>
    ''' Commits the kernel PC id: it writes only a changed value whose box is white, then rebuilds
    ''' device properties, flags the change and reloads the stored text.
    ''' </summary>
    Sub CommitKernelPcCanId()

        'AGGIORNO SHARED VAR E DB
        'VALUTO SE CI SONO MODIFICHE DA SALVARE SU VARIABILI
        If StringModule.ValTollerante_BinEsaDecSeparatori(DeviceCalibration.CalibrationImporter.GetCanIdValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, DeviceCalibration.CalibrationImporter.CanIdKind.PcKernel), False) <>
           StringModule.ValTollerante_BinEsaDecSeparatori(CanIDBaseToPC_Kernel.Text, False) Then
            If CanIDBaseToPC_Kernel.BackColor = Color.White Then
                DeviceCalibration.CalibrationImporter.SetCanIdValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, DeviceCalibration.CalibrationImporter.CanIdKind.PcKernel, CanIDBaseToPC_Kernel.Text)

                'AGGIORNO TUTTO
                DeviceContext.ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()
                DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
            End If
        End If

        'VISUALIZZO IL VALORE DEFINITIVO SULLA TEXTBOX
        CanIDBaseToPC_Kernel.BackColor = Color.White
        CanIDBaseToPC_Kernel.ForeColor = Color.Black
        ' Setting the trimmed stored value raises TextChanged when the text differs, so the
        ' colours end up matching what was saved.
        CanIDBaseToPC_Kernel.Text = DeviceCalibration.CalibrationImporter.GetCanIdValue(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, DeviceCalibration.CalibrationImporter.CanIdKind.PcKernel).Trim


        ValidateEcuCanId(True)
        ValidatePcCanId(True)

        'AGGIORNO COLORI ID BASE
        RefreshCanIdColors()

        ValidateEcuCanId(True)
        ValidatePcCanId(True)
        RefreshCanIdColors()


    End Sub


    ''' <summary>
    ''' The application PC id is not checked in this file. It is re-validated as a whole with the
    ''' other fields, then the application colour rules are applied.
    ''' </summary>
    Private Sub CanIDBaseToPC_App_TextChanged(sender As Object, e As EventArgs) Handles CanIDBaseToPC_App.TextChanged
        If Not (DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked And _isInitialized) Then Return

        ValidateCanIdFields(True)
        ValidateCanIds(True)
        RefreshCanIdColors()
    End Sub
#End Region


End Class
End Namespace
