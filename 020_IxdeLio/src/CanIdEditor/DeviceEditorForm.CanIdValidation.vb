' Checks the application CAN base ID that the device sends to the PC, as typed in
' CanIDBaseToPC_App, and colours the box. Blue text means the value differs from the stored one,
' and a red background means it is rejected. ApplyCanIdChange writes the value back to the device
' data set only when the box is white, then reloads the stored value and validates it again. The
' same partial class handles the button that detaches or sets up the ELF for the device, the
' kernel ID check, and the expert-mode toggle that controls which translation controls are shown.
Option Strict Off
Option Explicit On

Imports System.IO
Imports LandaVik
Imports IxdeLio
Imports IxdeLio.Generico
Imports GallaNor.CommonModuleAC
Imports GallaNor.EvneZa
Imports ECTDbClassLibrary
Imports ECTDbClassLibrary.CymeTix
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports LandaVik.LorneNex
Imports LandaVik.StringModule
Imports LandaVik.RegistryUtilityModule
Imports DeviceContext.ActiveDevice
Imports DeviceCalibration
Imports DeviceEditor.Validation
Imports DeviceEditorControlRegistry

Namespace CanIdEditor
Partial Class DeviceEditorForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The CAN ID rules depend on the application's communication line type. When accendi_label is
    ''' True, RefreshCanIdColors runs afterwards. ApplyCanIdChange relies on the BackColor this
    ''' method leaves behind.
    ''' </summary>
    Public Sub ValidateCanIdFields(Optional ByVal accendi_label As Boolean = True)

        Dim tempString As String, valoreBOOL As Boolean

        Dim tempsngl As String, tempsngT As String

        Dim ret As Integer
        Dim tmpLong As Integer
        Dim valoreSng As Double, valoreSngT As Double


        ' GetLine_App returns a string, so each case compares it with the string form of a
        ' CommunicationLineType code.
        Select Case SharedVars.JalvaNoObj.GetLine_App(DeviceDatabase.DeviceDataSet)
            Case LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.CanInternalLine), LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.RawEthernet), LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.RawSerial)
                tempsngT = CalibrationImporter.GetCanIdValue(DeviceDatabase.DeviceDataSet, CalibrationImporter.CanIdKind.AppCanBaseIdToPc)
                valoreSngT = StringModule.ValTollerante_BinEsaDecSeparatori(tempsngT)
                tempsngl = CanIDBaseToPC_App.Text
                valoreSng = StringModule.ValTollerante_BinEsaDecSeparatori(tempsngl)

                ' The stored and typed values are compared as parsed numbers, not as text, so a
                ' different spelling of the same number keeps the text black.
                If (valoreSngT = valoreSng) Then
                    CanIDBaseToPC_App.ForeColor = Color.Black
                Else
                    CanIDBaseToPC_App.ForeColor = Color.Blue
                End If

                If ValidEsa0x(CanIDBaseToPC_App.Text) Then
                    Try
                        tempString = CanIDBaseToPC_App.Text

                        ' CInt throws if the parsed Double is outside the Integer range. The Catch
                        ' below then turns the box red.
                        ret = CInt(StringModule.ValTollerante_BinEsaDecSeparatori(tempString))
                        Dim extendedIdValid As Boolean = True
                        Dim bitCount As Integer = 11

                        ' Extended IDs get a 29-bit limit, plus a check that _currentAppCanId
                        ' (after EstrapolaDatiDaIdEstesoSingolo) is no more than 262143, which is
                        ' 2^18 − 1. Standard IDs get an 11-bit limit.
                        If DeviceDatabase.DevIDVAR(DeviceDatabase.DeviceKeyWithOrWithoutMultiDeviceId).App_Extended_CAN_Id_Flag Then
                            EstrapolaDatiDaIdEstesoSingolo(ret, tmpLong, _currentAppCanId)
                            extendedIdValid = _currentAppCanId <= 262143
                            bitCount = 29
                        Else
                            tmpLong = ret
                        End If

                        ' With 11 bits the limit is 2^11 = 2048, so 2047 (0x7FF) stays white and
                        ' 2048 (0x800) turns red. With 29 bits the limit is 536870912.
                        If Not extendedIdValid Or ret >= 2 ^ bitCount Then
                            CanIDBaseToPC_App.BackColor = Color.Red
                        Else
                            CanIDBaseToPC_App.BackColor = Color.White
                        End If
                    Catch ex As Exception
                        SuperDebugPrintError(ex.Message)
                        CanIDBaseToPC_App.BackColor = Color.Red
                    End Try
                    ' An exact text match with the ECU base ID is rejected even if the value is in
                    ' range, because the two directions must not share an ID.
                    If CanIDBaseToEcu_App.Text = CanIDBaseToPC_App.Text Then
                        CanIDBaseToPC_App.BackColor = Color.Red
                    End If
                Else
                    CanIDBaseToPC_App.BackColor = Color.Red
                End If
            Case LandaVik.LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.LineCANOPEN)
                tempsngT = CalibrationImporter.GetCanIdValue(DeviceDatabase.DeviceDataSet, CalibrationImporter.CanIdKind.AppCanBaseIdToPc)
                valoreSngT = StringModule.ValTollerante_BinEsaDecSeparatori(tempsngT)
                tempsngl = CanIDBaseToPC_App.Text
                valoreSng = StringModule.ValTollerante_BinEsaDecSeparatori(tempsngl)

                If (valoreSngT = valoreSng) Then
                    CanIDBaseToPC_App.ForeColor = Color.Black
                Else
                    CanIDBaseToPC_App.ForeColor = Color.Blue
                End If

                If ValidEsa0x(CanIDBaseToPC_App.Text) Then
                    Try
                        tempString = CanIDBaseToPC_App.Text

                        valoreBOOL = True
                        If ValidEsa0x(tempString) Then
                            ' In CANopen an ID longer than four characters is rejected before
                            ' parsing. Otherwise it must be 1 to 255: "0x7F" gives 127 and stays
                            ' white, while "0x00" and "0x100" both fail.
                            If Len(tempString) > 4 Then
                                valoreBOOL = False
                            Else
                                ret = CInt(ValEsa(tempString))
                                valoreBOOL = ((ret > 0 And ret <= 255))
                            End If
                        End If

                        ' The comparison with the ECU ID ignores case and surrounding spaces here,
                        ' so "0x7f" and "0x7F " count as equal.
                        If CanIDBaseToEcu_App.Text.Trim.ToUpper = CanIDBaseToPC_App.Text.Trim.ToUpper Then
                            valoreBOOL = False
                        End If


                        If ValidEsa0x(CanIDBaseToPC_App.Text) And valoreBOOL Then
                            CanIDBaseToPC_App.BackColor = Color.White
                        Else
                            CanIDBaseToPC_App.BackColor = Color.Red

                        End If
                    Catch ex As Exception
                        SuperDebugPrintError(ex.Message)
                        CanIDBaseToPC_App.BackColor = Color.Red
                    End Try
                    If CanIDBaseToEcu_App.Text = CanIDBaseToPC_App.Text Then
                        CanIDBaseToPC_App.BackColor = Color.Red
                    End If
                Else
                    CanIDBaseToPC_App.BackColor = Color.Red
                End If
            ' Other line types leave the box colours unchanged.
            Case Else
        End Select

        If accendi_label Then
            RefreshCanIdColors()
        End If

    End Sub

    ''' <summary>
    ''' Runs when the PC base ID box loses focus; pressing Enter in the same box does the same
    ''' through CanIDBaseToPC_App_KeyDown.
    ''' </summary>
    Private Sub CanIDBaseToPC_App_LostFocus(sender As Object, e As EventArgs) Handles CanIDBaseToPC_App.LostFocus

        If DeviceDatabase.TheDeviceDatabaseFileIsOpenAndChecked And _isInitialized Then
            ApplyCanIdChange()


        End If
    End Sub

    ''' <summary>
    ''' Only Return triggers the apply. If Enter is followed by focus loss, the second call finds
    ''' the stored and typed values equal and only resets and revalidates.
    ''' </summary>
    Private Sub CanIDBaseToPC_App_KeyDown(sender As Object, e As KeyEventArgs) Handles CanIDBaseToPC_App.KeyDown

        If DeviceDatabase.TheDeviceDatabaseFileIsOpenAndChecked And _isInitialized Then

            If e.KeyCode = Keys.Return Then
                ApplyCanIdChange()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Commits the typed PC base ID only if it differs numerically from the stored value and the
    ''' last validation left the box white. In every case the box is then reloaded from the data
    ''' set, so a rejected entry is thrown away.
    ''' </summary>
    Public Sub ApplyCanIdChange()

        Dim RXValue As String

        Dim valoreSng As Double, valoreSngT As Double

        RXValue = CalibrationImporter.GetCanIdValue(DeviceDatabase.DeviceDataSet, CalibrationImporter.CanIdKind.AppCanBaseIdToPc)
        valoreSngT = StringModule.ValTollerante_BinEsaDecSeparatori(RXValue)
        valoreSng = StringModule.ValTollerante_BinEsaDecSeparatori(CanIDBaseToPC_App.Text)

        If Not (valoreSngT = valoreSng) Then

            If CanIDBaseToPC_App.BackColor = Color.White Then

                CalibrationImporter.SetCanIdValue(DeviceDatabase.DeviceDataSet, CalibrationImporter.CanIdKind.AppCanBaseIdToPc, CanIDBaseToPC_App.Text)

                ' Device properties are reloaded and the change flag is raised only after the
                ' value has been written into the data set.
                DeviceDatabase.GetDevicePropertiesMACRO()

                CalibrationImporter.UpdateChangeFlagAndRefresh()

            End If

        End If

        ' The colours are reset before the reload so that ValidateCanIdFields recomputes them from
        ' the stored value, not from the discarded entry.
        CanIDBaseToPC_App.BackColor = Color.White
        CanIDBaseToPC_App.ForeColor = Color.Black
        CanIDBaseToPC_App.Text = CalibrationImporter.GetCanIdValue(DeviceDatabase.DeviceDataSet, CalibrationImporter.CanIdKind.AppCanBaseIdToPc)

        ValidateCanIdFields()

        ValidateCanIds(True)

        RefreshCanIdColors()

    End Sub

    ''' <summary>
    ''' For an ELF-based device, the ELF is detached only when its base device has at most one
    ''' child. With more children, message 55 is shown and nothing changes. A device that is not
    ''' ELF-based goes through the setup path in the Else branch.
    ''' </summary>
    Private Sub ButtonElfOriented_Click(sender As Object, e As EventArgs) Handles ButtonElfOriented.Click

        If DeviceDatabase.ElfOriented Then
            Dim DeviceParent As Integer = SharedVars.JalvaNoObj.GetDevice_BaseIndex_FromDeviceIndex(DeviceDatabase.IndiceDevice)
            If SharedVars.JalvaNoObj.GetDevice_ChildrenCount(DeviceParent) > 1 Then
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 55)

            Else
                If Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 54) = MsgBoxResult.Yes Then
                    Dim EstrattoNuovaVersione As New IndefiniteProgress(False)
                    Try
                    EstrattoNuovaVersione.Show()
                    EstrattoNuovaVersione.Refresh()
                    SetECTClientSettingRegistryValue("IxdeLioNewDeviceVersion", True)

                    ' The file is copied with overwrite before the delete, so the full-form file
                    ' is removed only if File.Copy did not throw.
                    File.Copy(SharedVars.JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(DeviceDatabase.IndiceDevice), SharedVars.JalvaNoObj.GetDevice_FullPath_InBaseForm_WithoutELF_FromDeviceIndex(DeviceDatabase.IndiceDevice), True)
                    File.Delete(SharedVars.JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(DeviceDatabase.IndiceDevice))

                    ' Only the first ELFData row is cleared. The row must exist, or the assignment
                    ' throws.
                    DeviceDatabase.DeviceDataSet.Tables("ELFData").Rows(0).Item("ELFName") = ""
                    DeviceDatabase.DeviceDataSet.Tables("ELFData").Rows(0).Item("ELFDate") = ""
                    DeviceDatabase.LogicallyDeclaredChangeFlag = True

                    SharedVars.JalvaNoObj.SetDtbElfEstName(SharedVars.MyRemotableDatabaseManagementInterfaceObj, DeviceDatabase.IndiceDevice, "")

                    DeviceDatabase.GetDevicePropertiesMACRO()
                    CalibrationImporter.UpdateChangeFlagAndRefresh()
                    ' The open-and-checked flag and SetBusy(False) stay in effect for the whole
                    ' reload below. Both are restored together once all calibration views have
                    ' been rebuilt.
                    DeviceDatabase.TheDeviceDatabaseFileIsOpenAndChecked = False
                    SetBusy(False)

                    ' ElfOriented is read again after GetDevicePropertiesMACRO, and any existing
                    ' elfo is disposed before a new ElfClass replaces it.
                    If DeviceDatabase.ElfOriented Then
                        If Not elfo Is Nothing Then elfo.Dispose() : elfo = Nothing
                        elfo = New ElfClass
                    End If

                    DeviceDatabase.Data_VerificaContenutoDb(True)

                    PopulateCanIdFields()

                    CalibrationImporter.ResetCalibrationViews()
                    CalibrationImporter.RefreshSections()
                    CalibrationImporter.RefreshChannels()
                    CalibrationImporter.RefreshParameters()
                    CalibrationImporter.RefreshVirtualChannels()
                    CalibrationImporter.InitializeCalibration()
                    CalibrationImporter.AddDeviceInfoTab()
                    CalibrationImporter.LoadCanIdList()

                    DeviceDatabase.TheDeviceDatabaseFileIsOpenAndChecked = True
                    SetBusy(True)

                    RefreshElfState()

                    CalibrationValidationUi.ClearCalibrationTabIcons()

                    Finally
                    EstrattoNuovaVersione.Dispose()
                    End Try
                End If
            End If
        Else 'case blank device

            ' A failure to clear ELFIDStringName is only logged, and setup continues.
            Try
                DeviceDatabase.DeviceDataSet.Tables("ELFData").Rows(0).Item("ELFIDStringName") = ""
            Catch ex As Exception
                SuperDebugPrintError(ex.Message)
            End Try

            CalibrationImporter.SetSharedAxesTab(True)
            ApplyDatabaseFileNames(True)

            ' This path runs the same reload sequence as the ELF branch, but without Try/Finally
            ' around the progress window.
            Dim EstrattoNuovaVersione As New IndefiniteProgress(False)
            EstrattoNuovaVersione.Show()
            EstrattoNuovaVersione.Refresh()

            SetECTClientSettingRegistryValue("IxdeLioNewDeviceVersion", True)

            DeviceDatabase.TheDeviceDatabaseFileIsOpenAndChecked = False

            SetBusy(False)

            If DeviceDatabase.ElfOriented Then
                If Not elfo Is Nothing Then elfo.Dispose() : elfo = Nothing
                elfo = New ElfClass
            End If

            DeviceDatabase.Data_VerificaContenutoDb(True)

            PopulateCanIdFields()

            CalibrationImporter.ResetCalibrationViews()
            CalibrationImporter.RefreshSections()
            CalibrationImporter.RefreshChannels()
            CalibrationImporter.RefreshParameters()
            CalibrationImporter.RefreshVirtualChannels()
            CalibrationImporter.InitializeCalibration()
            CalibrationImporter.AddDeviceInfoTab()
            CalibrationImporter.LoadCanIdList()

            DeviceDatabase.TheDeviceDatabaseFileIsOpenAndChecked = True
            SetBusy(True)

            RefreshElfState()

            EstrattoNuovaVersione.Dispose()

        End If
    End Sub

    ''' <summary>
    ''' The conversions themselves are the check. CByte throws for a kernel ID outside 0 to 255 (for
    ''' example 256), and CUInt throws for a negative or too-large stored kernel value. Either
    ''' failure marks KernelIdBox red.
    ''' </summary>
    Public Sub ValidateKernelId()
        Try
            Dim kernelId As Byte
            Dim kernelBaseId As UInteger
            kernelId = CByte(StringModule.ValTollerante_BinEsaDecSeparatori(KernelIdBox.Text))
            kernelBaseId = CUInt(StringModule.ValTollerante_BinEsaDecSeparatori(CalibrationImporter.GetCanIdValue(DeviceDatabase.DeviceDataSet, CalibrationImporter.CanIdKind.KernelId)))
            KernelIdBox.BackColor = Color.White
        Catch ex As Exception
            SuperDebugPrintError(ex.Message)
            KernelIdBox.BackColor = Color.Red
        End Try
    End Sub

    ''' <summary>
    ''' The button toggles ExpertModeActive. The caption and icon are set to match the new state,
    ''' then the enabled state, descriptor buttons, expert access checks and translation group are
    ''' updated to follow the flag.
    ''' </summary>
    Private Sub OnExpertModeClick(sender As Object, e As EventArgs) Handles ExpertMode.Click
        If ControlRegistry.ExpertModeActive Then
            ExpertMode.Text = VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_EXPERTMODE_OFF")
            ExpertMode.Image = My.Resources.glasses_disable_16
            ControlRegistry.ExpertModeActive = False
        Else
            ExpertMode.Text = VoceDiDatabaseMenu(SharedVars, Me.Name, "BUTTON_EXPERTMODE_ON")
            ExpertMode.Image = My.Resources.glasses_16
            ControlRegistry.ExpertModeActive = True
        End If
        UpdateControlsEnabledState()
        CalibrationImporter.UpdateDescriptorButtons()
        CalibrationImporter.CheckExpertModeAccess()
        UpdateTranslationVisibility()
    End Sub

    ''' <summary>
    ''' Row 3 of ContenitorePrimaPagina holds the translation group. It is collapsed to height 0
    ''' when hidden, and its RowStyles must have at least four entries.
    ''' </summary>
    Public Sub UpdateTranslationVisibility()
        If ControlRegistry.ExpertModeActive Then
            ContenitorePrimaPagina.RowStyles(3).Height = 100
            TranslationGroup.Visible = True
        Else
            TranslationGroup.Visible = False
            ContenitorePrimaPagina.RowStyles(3).Height = 0
        End If
    End Sub

End Class
End Namespace
