' Wraps one DataRow describing a memory area and decides whether its address, size,
' external-application and S-record fields agree with the area's transfer mode. Validated first
' runs ConvalidaCampiIndirizzi, which reads ToDeviceVia and CalibrationType to choose which field
' groups apply. It runs the shared checkers on those groups and marks every skipped group as
' valid. Validated then ANDs all the flags together. The shared checkers take plain strings and
' report through ByRef parameters, so they can also be called without an instance; address checks
' defer to IndirizzoLegale on the active device. The flags are set only inside
' ConvalidaCampiIndirizzi, so they describe the row as it was at the last Validated call.
Imports LandaVik.LorneNex
Imports LandaVik.StringModule


Namespace IxdeLio
Public Class MemoryAreaClass

    ''' <summary>
    ''' Each _Free flag holds one check result from the last ConvalidaCampiIndirizzi run; True means
    ''' the field passed or its group did not apply.
    ''' </summary>
    Private gbll_StopTimeAddress_Free As Boolean
    Private gbll_StartTimeAddress_Free As Boolean
    Private gbll_AmmSize_Free As Boolean
    Private gbll_AmmPageSize_Free As Boolean

    Private gbll_StartTimeAddress_PermanentWrite_Free As Boolean
    Private gbll_StopTimeAddress_PermanentWrite_Free As Boolean
    Private gbll_AmmSize_PermanentWrite_Free As Boolean
    Private gbll_AmmPageSize_PermanentWrite_Free As Boolean

    Private gbll_ResetECUAddress_Free As Boolean
    Private gbll_ExtApp_Free As Boolean
    Private gbll_Process_SRecordStartAddress_Free As Boolean
    Private gbll_Process_SRecordSize_Free As Boolean
    Private gbll_Process_SRecordFill_Free As Boolean


    ''' <summary>
    ''' The row is held by reference, so SetValue writes straight into the caller's DataTable, and
    ''' MMDataRow returns that same row.
    ''' </summary>
    Private gdtRow As DataRow
    Private gbll_ShutDownTimeSecondsAddress_Free As Boolean

    ''' <summary>
    ''' Nothing is checked at construction; the flags stay False until Validated runs.
    ''' </summary>
    Sub New(ByVal dataRow As DataRow)

        gdtRow = dataRow

    End Sub


    Function MMDataRow() As DataRow

        Return gdtRow

    End Function

    ''' <summary>
    ''' Writes one column by name; the flags are not recomputed until Validated is called again.
    ''' </summary>
    Public Sub SetValue(ByVal nome As String, ByVal value As Object)

        gdtRow(nome) = value

    End Sub

    ''' <summary>
    ''' Recomputes every flag from the current row contents before combining them, so edits made
    ''' through SetValue are always reflected in the result.
    ''' </summary>
    Function Validated() As Boolean

        ConvalidaCampiIndirizzi()

        Dim ris As Boolean

        ris =
            gbll_ExtApp_Free And
            gbll_ShutDownTimeSecondsAddress_Free And
            gbll_AmmSize_Free And
            gbll_StartTimeAddress_Free And
            gbll_StopTimeAddress_Free And
            gbll_AmmPageSize_Free And
            gbll_AmmSize_PermanentWrite_Free And
            gbll_StartTimeAddress_PermanentWrite_Free And
            gbll_StopTimeAddress_PermanentWrite_Free And
            gbll_AmmPageSize_PermanentWrite_Free And
            gbll_ResetECUAddress_Free And
            gbll_Process_SRecordFill_Free And
            gbll_Process_SRecordStartAddress_Free And
            gbll_Process_SRecordSize_Free

        If Not (ris) Then

        End If

        Validated = ris


    End Function


    ''' <summary>
    ''' All flags start False. Each group below then either runs its checkers or sets its flags True
    ''' when the group does not apply to this area.
    ''' </summary>
    Private Sub ConvalidaCampiIndirizzi()

        gbll_ShutDownTimeSecondsAddress_Free = False
        gbll_StartTimeAddress_Free = False
        gbll_StopTimeAddress_Free = False
        gbll_AmmSize_Free = False
        gbll_AmmPageSize_Free = False

        gbll_StartTimeAddress_PermanentWrite_Free = False
        gbll_StopTimeAddress_PermanentWrite_Free = False
        gbll_AmmSize_PermanentWrite_Free = False
        gbll_AmmPageSize_PermanentWrite_Free = False
        gbll_ResetECUAddress_Free = False
        gbll_ExtApp_Free = False
        gbll_Process_SRecordStartAddress_Free = False
        gbll_Process_SRecordSize_Free = False
        gbll_Process_SRecordFill_Free = False

        Dim dtRow As DataRow = gdtRow

        ' The column must hold a value convertible to Integer; it selects which field groups are
        ' checked.
        Dim rowMemoryVia As Integer = dtRow.Item("ToDeviceVia")
        ' The stored number is converted to Int32 and then taken as a SoftwareCategory value,
        ' which picks the per-category variants in the Select below.
        Dim rowCalibrationType As SoftwareCategory = Convert.ToInt32(dtRow.Item("CalibrationType"))

        Dim abll_FlashArea As Boolean = False

        Dim abll_AmmSizeAndPageArea As Boolean = False
        Dim abll_AmmStopTimeArea As Boolean = False
        Dim abll_ExtAppArea As Boolean = False
        Dim abll_ResetECUArea As Boolean = False
        Dim abll_ProcessArea As Boolean = False

        ' Maps the transfer mode to field groups. Mode 0 enables S-record and stop-time checks;
        ' the permanent-write group is added for EngineRom, RomCalibration, Neutral and Flash, and
        ' the reset address for Flash. Mode 1 checks only the flash start address. Mode 2 enables
        ' external app, S-record, and stop-time checks for those categories, plus the reset
        ' address for Flash. Mode 3 checks only stop-time, mode 4 only the external app, and mode
        ' 5 or a negative value checks nothing. A value above 5 matches no case, so every group is
        ' skipped and Validated returns True.
        Select Case rowMemoryVia
            Case 0 ' SWITCH OR BOOT
                abll_FlashArea = False
                Select Case rowCalibrationType
                    Case SoftwareCategory.EngineRom, SoftwareCategory.RomCalibration, SoftwareCategory.Neutral
                        abll_AmmSizeAndPageArea = True
                        abll_AmmStopTimeArea = True
                    Case SoftwareCategory.Flash
                        abll_AmmSizeAndPageArea = True
                        abll_AmmStopTimeArea = True
                        abll_ResetECUArea = True
                    Case Else
                        abll_AmmSizeAndPageArea = False
                        abll_AmmStopTimeArea = False
                End Select
                abll_ProcessArea = True
            Case 1 ' FLASH HEX
                abll_FlashArea = True
                abll_AmmSizeAndPageArea = False
                abll_AmmStopTimeArea = False

                abll_ProcessArea = False
            Case 2 'EXTERNAL APPLICATION
                abll_FlashArea = False
                abll_ExtAppArea = True
                abll_AmmSizeAndPageArea = False
                Select Case rowCalibrationType
                    Case SoftwareCategory.EngineRom, SoftwareCategory.RomCalibration, SoftwareCategory.Neutral
                        abll_AmmStopTimeArea = True
                    Case SoftwareCategory.Flash
                        abll_AmmStopTimeArea = True
                        abll_ResetECUArea = True
                    Case Else
                        abll_AmmStopTimeArea = False
                End Select
                abll_ProcessArea = True
            Case 3 'FORCE BOOT
                abll_FlashArea = False
                abll_AmmSizeAndPageArea = False
                abll_AmmStopTimeArea = True
                abll_ProcessArea = False
            Case 4 'APPLICATIVE RESET
                abll_FlashArea = False
                abll_ExtAppArea = True
                abll_AmmSizeAndPageArea = False
                abll_AmmStopTimeArea = False
                abll_ProcessArea = False
            Case 5
                abll_FlashArea = False
                abll_AmmSizeAndPageArea = False
                abll_AmmStopTimeArea = False
                abll_ProcessArea = False
            Case Is < 0
                abll_FlashArea = False
                abll_AmmSizeAndPageArea = False
                abll_AmmStopTimeArea = False

        End Select

        Dim bll_IndirizzoConfermato As Boolean = False

        If abll_FlashArea Then
            ' The result of the flash start address check is stored in
            ' gbll_ShutDownTimeSecondsAddress_Free, which is the flag Validated reads for this
            ' group.
            VerificaCorrettezzaIndirizzo("XA_FlashStartAddress", dtRow.Item("XA_FlashStartAddress"), rowCalibrationType, bll_IndirizzoConfermato, gbll_ShutDownTimeSecondsAddress_Free)
        Else
            gbll_ShutDownTimeSecondsAddress_Free = True
        End If

        If abll_ExtAppArea Then
            VerificaCorrettezzaApplicazioneEsterna(dtRow.Item("ExtApp_FileName"), rowMemoryVia, gbll_ExtApp_Free)
        Else
            gbll_ExtApp_Free = True
        End If


        ' The four single-field checks run first. The cross-field check at the end then overwrites
        ' the permanent-write size and stop flags, so that check has the final say on those two.
        If abll_AmmSizeAndPageArea Then
            VerificaCorrettezzaIndirizzo("XA_AMMStartAddress_PermanentWrite", dtRow.Item("XA_AMMStartAddress_PermanentWrite"), rowCalibrationType, bll_IndirizzoConfermato, gbll_StartTimeAddress_PermanentWrite_Free)
            VerificaCorrettezzaIndirizzo("XA_AMMStopAddress_PermanentWrite", dtRow.Item("XA_AMMStopAddress_PermanentWrite"), rowCalibrationType, bll_IndirizzoConfermato, gbll_StopTimeAddress_PermanentWrite_Free)
            ' "XAV_SizeValue_PermanentWrite" matches no named case in VerificaCorrettezzaIndirizzo
            ' and none of its prefixes, so it is checked with every option False.
            VerificaCorrettezzaIndirizzo("XAV_SizeValue_PermanentWrite", dtRow.Item("XAV_SizeValue_PermanentWrite"), rowCalibrationType, bll_IndirizzoConfermato, gbll_AmmSize_PermanentWrite_Free)
            VerificaCorrettezzaIndirizzo("XAV_PageSizeValue_PermanentWrite", dtRow.Item("XAV_PageSizeValue_PermanentWrite"), rowCalibrationType, bll_IndirizzoConfermato, gbll_AmmPageSize_PermanentWrite_Free)

            VerificaAbilitazioneCampiSubordinatiAStartAddress_PermanentWrite(dtRow.Item("XA_AMMStartAddress_PermanentWrite"), dtRow.Item("XA_AMMStopAddress_PermanentWrite"), dtRow.Item("XAV_SizeValue_PermanentWrite"), gbll_AmmSize_PermanentWrite_Free, gbll_StopTimeAddress_PermanentWrite_Free)

        Else
            gbll_StartTimeAddress_PermanentWrite_Free = True
            gbll_StopTimeAddress_PermanentWrite_Free = True
            gbll_AmmSize_PermanentWrite_Free = True
            gbll_AmmPageSize_PermanentWrite_Free = True
        End If

        If abll_AmmStopTimeArea Then
            VerificaCorrettezzaIndirizzo("XA_AMMStartAddress", dtRow.Item("XA_AMMStartAddress"), rowCalibrationType, bll_IndirizzoConfermato, gbll_StartTimeAddress_Free)
            VerificaCorrettezzaIndirizzo("XA_AMMStopAddress", dtRow.Item("XA_AMMStopAddress"), rowCalibrationType, bll_IndirizzoConfermato, gbll_StopTimeAddress_Free)
            VerificaCorrettezzaIndirizzo("XAV_SizeValue", dtRow.Item("XAV_SizeValue"), rowCalibrationType, bll_IndirizzoConfermato, gbll_AmmSize_Free)
            VerificaCorrettezzaIndirizzo("XAV_PageSizeValue", dtRow.Item("XAV_PageSizeValue"), rowCalibrationType, bll_IndirizzoConfermato, gbll_AmmPageSize_Free)

            ' Runs after the single-field checks and replaces gbll_AmmSize_Free and
            ' gbll_StopTimeAddress_Free with the start/stop/size consistency result.
            VerificaAbilitazioneCampiSubordinatiAStartAddress(dtRow.Item("XA_AMMStartAddress"),
                dtRow.Item("XA_AMMStopAddress"),
                dtRow.Item("XAV_SizeValue"),
                gbll_AmmSize_Free, gbll_StopTimeAddress_Free)
        Else
            gbll_StartTimeAddress_Free = True
            gbll_StopTimeAddress_Free = True
            gbll_AmmSize_Free = True
            gbll_AmmPageSize_Free = True
        End If


        ' The reset address is checked only when the table has that column; tables without it
        ' always pass this group.
        If abll_ResetECUArea And dtRow.Table.Columns.Contains("XA_ResetECUAddress") Then
            VerificaCorrettezzaIndirizzo("XA_ResetECUAddress", dtRow.Item("XA_ResetECUAddress"), rowCalibrationType, bll_IndirizzoConfermato, gbll_ResetECUAddress_Free)
        Else
            gbll_ResetECUAddress_Free = True
        End If

        If abll_ProcessArea Then
            ' Each S-record check gets all three fields because an empty field is acceptable only
            ' when the other two are empty as well.
            VerificaCorrettezzaSRecordPureAddress(dtRow.Item("SRecordStartAddress"), dtRow.Item("SRecordMaxSize"), dtRow.Item("SRecordFill"), bll_IndirizzoConfermato, gbll_Process_SRecordStartAddress_Free)
            VerificaCorrettezzaSRecordPureSize(dtRow.Item("SRecordStartAddress"), dtRow.Item("SRecordMaxSize"), dtRow.Item("SRecordFill"), bll_IndirizzoConfermato, gbll_Process_SRecordSize_Free)
            VerificaCorrettezzaSRecordFillByte(dtRow.Item("SRecordStartAddress"), dtRow.Item("SRecordMaxSize"), dtRow.Item("SRecordFill"), bll_IndirizzoConfermato, gbll_Process_SRecordFill_Free)
        Else
            gbll_Process_SRecordStartAddress_Free = True
            gbll_Process_SRecordSize_Free = True
            gbll_Process_SRecordFill_Free = True
        End If

    End Sub


    ''' <summary>
    ''' True when the text passes ValidEsa0x and its value fits in one byte. A value of 255 passes
    ''' and 256 fails. The ULong comparison with 0 always holds, so only the upper bound filters.
    ''' </summary>
    Public Shared Function HexByteOK(Testo As String) As Boolean

        Dim ris As Boolean = ValidEsa0x(Testo)

        If Not (ris) Then Return False

        Dim ValoreEsadec As ULong = ValEsa(Testo)

        HexByteOK = (ValoreEsadec >= 0) And (ValoreEsadec <= 255)

    End Function


    ''' <summary>
    ''' Field names pick the option flags passed to IndirizzoLegale, and that call decides
    ''' validated. contentIsConfirmed becomes True only when IndirizzoLegale accepts the content.
    ''' </summary>
    Public Shared Sub VerificaCorrettezzaIndirizzo(fieldName As String, contentToConfirm As String, calibrationtype As SoftwareCategory, ByRef contentIsConfirmed As Boolean, ByRef validated As Boolean)

        contentIsConfirmed = False
        validated = False

        Dim bll_ParametroDefinitoInCalibration As Boolean = False

        Dim bll_AbilitaLabelIndirizzo As Boolean = False
        Dim bll_ApplicaColoreSfondoGiallo As Boolean = False
        Dim bll_ValoreDimensione As Boolean = False

        Select Case fieldName

            Case "XA_FlashStartAddress"
                bll_ParametroDefinitoInCalibration = True
                bll_AbilitaLabelIndirizzo = True

            Case "XAV_SizeBox", "XAV_SizeBox_PermanentWrite"
                bll_ApplicaColoreSfondoGiallo = True
                bll_ValoreDimensione = True


            Case "XAV_PageSizeValue", "XAV_PageSizeValue_PermanentWrite"
                bll_ApplicaColoreSfondoGiallo = True

            Case "XA_AMMStartAddress", "XA_AMMStartAddress_PermanentWrite"
                ' For RomCalibration, a start address is checked with the same yellow-background
                ' and size options as a size field. Other categories treat it only as a parameter
                ' defined in the calibration.
                If calibrationtype = SoftwareCategory.RomCalibration Then
                    bll_ApplicaColoreSfondoGiallo = True
                    bll_ValoreDimensione = True
                    bll_ParametroDefinitoInCalibration = True
                Else
                    bll_ParametroDefinitoInCalibration = True
                End If


            Case "XA_AMMStopAddress", "XA_AMMStopAddress_PermanentWrite", "XA_ShutDownTimeAddressBox", "XA_ResetECUAddress", "SRecordStartAddress"
                bll_ParametroDefinitoInCalibration = True

            Case Else

                ' Any field name beginning "Value_XA" is treated as a parameter defined in the
                ' calibration; other unknown names use all options False.
                If fieldName.StartsWith("Value_XA") Then
                    bll_ParametroDefinitoInCalibration = True
                End If

        End Select

        validated = DeviceContext.ActiveDevice.CurrentDevice.IndirizzoLegale(contentToConfirm, bll_AbilitaLabelIndirizzo, bll_ParametroDefinitoInCalibration, bll_ApplicaColoreSfondoGiallo, bll_ValoreDimensione, False, "")

        If Not (validated) Then
            ' A rejected value stays rejected, except for an empty XA_ResetECUAddress, which is
            ' accepted without being confirmed. For example, "" for that field gives validated
            ' True and contentIsConfirmed False.
            If (fieldName <> "XA_ResetECUAddress") Or (fieldName = "XA_ResetECUAddress" And contentToConfirm <> "") Then
                validated = False
            Else
                validated = True
            End If
        Else
            validated = True
            contentIsConfirmed = True
        End If


    End Sub


    ''' <summary>
    ''' Passes when the translated file name exists on disk. When the file is missing, mode 4 always
    ''' fails, other non-negative modes pass only for a blank name, and negative modes fail.
    ''' </summary>
    Public Shared Sub VerificaCorrettezzaApplicazioneEsterna(ExternalApplicationFileName As String, ToDeviceVia As Integer, ByRef validated As Boolean)
        validated = False

        If System.IO.File.Exists(GallaNor.BriraLix.TranslatedFileName(ExternalApplicationFileName)) Then
            validated = True
        Else
            If ToDeviceVia >= 0 Then
                Select Case ToDeviceVia
                    Case 4
                        validated = False
                    Case Else
                        If ExternalApplicationFileName.Trim() = "" Then
                            validated = True
                        Else
                            validated = False
                        End If
                End Select
            Else
                validated = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' With a start address set, exactly one of stop address or size may be filled; without one,
    ''' both must be empty. For example, start "A", stop "", size "S" checks S as a size through
    ''' IndirizzoLegale, and the stop passes because it is empty. Start "A" with both stop and size
    ''' filled fails both flags.
    ''' </summary>
    Public Shared Sub VerificaAbilitazioneCampiSubordinatiAStartAddress(XA_AMMStartAddress As String, XA_AMMStopAddress As String, XAV_SizeBox As String, ByRef sizeValidated As Boolean, ByRef stopAddressValidated As Boolean)
        sizeValidated = False
        stopAddressValidated = False


        ' Size is required only when a start address is given and the stop address is empty.
        Dim StartAddressEditorDisabilitato As Boolean = (XA_AMMStartAddress <> "") And (XA_AMMStopAddress = "")
        ' Stop address is required only when a start address is given and the size is empty.
        Dim stopTimeAddressButtonVisible As Boolean = (XA_AMMStartAddress <> "") And (XAV_SizeBox = "")

        If StartAddressEditorDisabilitato Then
            If XAV_SizeBox = "" Then
                sizeValidated = False
            Else
                ' The size is checked with the yellow-background and size options, matching how
                ' VerificaCorrettezzaIndirizzo treats size fields.
                If DeviceContext.ActiveDevice.CurrentDevice.IndirizzoLegale(XAV_SizeBox, False, False, True, True, False, "") Then
                    sizeValidated = True
                Else
                    sizeValidated = False
                End If
            End If
        Else
            If XAV_SizeBox = "" Then
                sizeValidated = True
            Else
                sizeValidated = False
            End If
        End If

        If stopTimeAddressButtonVisible Then
            If XA_AMMStopAddress = "" Then
                stopAddressValidated = False
            Else
                ' The stop address is checked as a parameter defined in the calibration, the same
                ' option set VerificaCorrettezzaIndirizzo uses for stop addresses.
                If DeviceContext.ActiveDevice.CurrentDevice.IndirizzoLegale(XA_AMMStopAddress, False, True, False, False, False, "") Then
                    stopAddressValidated = True
                Else
                    stopAddressValidated = False
                End If
            End If
        Else
            If XA_AMMStopAddress = "" Then
                stopAddressValidated = True
            Else
                stopAddressValidated = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies the same start/stop/size rule as VerificaAbilitazioneCampiSubordinatiAStartAddress
    ''' to the permanent-write fields. Changes to one rule may need to be mirrored in the other.
    ''' </summary>
    Public Shared Sub VerificaAbilitazioneCampiSubordinatiAStartAddress_PermanentWrite(XA_AMMStartAddress_PermanentWrite As String, XA_AMMStopAddress_PermanentWrite As String, XAV_SizeBox_PermanentWrite As String, ByRef sizeValidated As Boolean, ByRef stopAddressValidated As Boolean)
        sizeValidated = False
        stopAddressValidated = False

        Dim StartAddressEditorDisabilitato As Boolean = (XA_AMMStartAddress_PermanentWrite <> "") And (XA_AMMStopAddress_PermanentWrite = "")
        Dim stopTimeAddressButtonVisible As Boolean = (XA_AMMStartAddress_PermanentWrite <> "") And (XAV_SizeBox_PermanentWrite = "")

        If StartAddressEditorDisabilitato Then
            If XAV_SizeBox_PermanentWrite = "" Then
                sizeValidated = False
            Else
                If DeviceContext.ActiveDevice.CurrentDevice.IndirizzoLegale(XAV_SizeBox_PermanentWrite, False, False, True, True, False, "") Then
                    sizeValidated = True
                Else
                    sizeValidated = False
                End If
            End If
        Else
            If XAV_SizeBox_PermanentWrite = "" Then
                sizeValidated = True
            Else
                sizeValidated = False
            End If
        End If

        If stopTimeAddressButtonVisible Then
            If XA_AMMStopAddress_PermanentWrite = "" Then
                stopAddressValidated = False
            Else
                If DeviceContext.ActiveDevice.CurrentDevice.IndirizzoLegale(XA_AMMStopAddress_PermanentWrite, False, True, False, False, False, "") Then
                    stopAddressValidated = True
                Else
                    stopAddressValidated = False
                End If
            End If
        Else
            If XA_AMMStopAddress_PermanentWrite = "" Then
                stopAddressValidated = True
            Else
                stopAddressValidated = False
            End If
        End If

    End Sub


    ''' <summary>
    ''' A fill that HexByteOK accepts is valid and confirmed. An empty fill is valid only when start
    ''' address and size are also empty, and any other text fails.
    ''' </summary>
    Public Shared Sub VerificaCorrettezzaSRecordFillByte(SRecordStartAddress As String, SRecordMaxSize As String, SRecordFill As String, ByRef contentIsConfirmed As Boolean, ByRef validated As Boolean)
        validated = False
        contentIsConfirmed = False

        If Not (HexByteOK(SRecordFill)) Then
            If SRecordFill <> "" Then
                validated = False
            Else
                If SRecordStartAddress <> "" Or SRecordMaxSize <> "" Then
                    validated = False
                Else
                    validated = True
                End If
            End If
        Else
            validated = True
            contentIsConfirmed = True
        End If
    End Sub


    ''' <summary>
    ''' An empty size is valid only when all three S-record fields are empty, and it is marked
    ''' confirmed either way. A non-empty size must pass ValidDecimal or ValidEsa0x, and then its
    ''' value from ValTollerante_BinEsaDecSeparatori must be zero or more.
    ''' </summary>
    Public Shared Sub VerificaCorrettezzaSRecordPureSize(SRecordStartAddress As String, SRecordMaxSize As String, SRecordFill As String, ByRef contentIsConfirmed As Boolean, ByRef validated As Boolean)
        validated = False
        contentIsConfirmed = False

        If (SRecordMaxSize = "") Then
            If (SRecordStartAddress + SRecordMaxSize + SRecordFill) <> "" Then validated = False Else validated = True
            contentIsConfirmed = True
        Else
            If (Not (ValidDecimal(SRecordMaxSize)) And Not (ValidEsa0x(SRecordMaxSize))) Then

                validated = False

            Else

                If (SRecordMaxSize = "") Or (ValTollerante_BinEsaDecSeparatori(SRecordMaxSize, False) >= 0) Then
                    validated = True
                    contentIsConfirmed = True
                Else

                    validated = False

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' An empty start address follows the same all-empty rule as the size check. A non-empty one is
    ''' valid and confirmed only when the calibration importer reports it as an offline address.
    ''' </summary>
    Public Shared Sub VerificaCorrettezzaSRecordPureAddress(SRecordStartAddress As String, SRecordMaxSize As String, SRecordFill As String, ByRef contentIsConfirmed As Boolean, ByRef validated As Boolean)

        contentIsConfirmed = False
        validated = False

        If SRecordStartAddress = "" Then
            If (SRecordStartAddress + SRecordMaxSize + SRecordFill) <> "" Then validated = False Else validated = True
            contentIsConfirmed = True
        Else
            If Not (DeviceCalibration.CalibrationImporter.HasOfflineAddress(SRecordStartAddress)) Then
                validated = False
            Else
                validated = True
                contentIsConfirmed = True
            End If
        End If

    End Sub

End Class
End Namespace
