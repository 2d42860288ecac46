' Refreshes every control of one display window from the latest device data. For each cached
' control it decides authorisation, works out the engineering value and its formatted text in
' risp, and then pushes that text or value into the matching widget: measure box, potentiometer,
' gauge, LED or memory dump. Potentiometers can also write their value back to the device and poll
' it until it reads back or 500 ms pass. Locals declared before the loop (risp, gdn,
' val_da_visualizzare_per_pot, dato_ing_scalato_bin, valore_led) are shared by all iterations, and
' the first Select feeds values to the later ones. The strip chart is refreshed once, after the
' loop.
Imports VallaLin
Imports VallaLin.UtilityFunctions
Imports MelriZa
Imports MelriZa.OtherForms
Imports GallaNor
Imports LandaVik
Imports IxneLor
Imports BelneVex
Imports Nevron.Chart
Imports Nevron.Chart.WinForm
Imports notifier_function_prototype

Namespace App.Calibration
    Partial Class DisplayWindow

        ''' <summary>
        ''' AGGIORNA TUTTI I CONTROLLI DI TIPO NUMERICO CON IL DATO RICEVUTO DAL DEVICE
        ''' </summary>
        Public Sub UpdateDisplayValues()
            ' Raw device encoding of the clamped potentiometer value. It is set only in the
            ' CTRL_TIPO_POT formatting branch, then compared with the device value and written to
            ' the device and checked on read-back.
            Dim dato_ing_scalato_bin As ULong
            ' Number whose bit or range decides a LED's on/off state. It is declared once for the
            ' whole loop.
            Dim valore_led As Double
            Dim val_da_visualizzare_per_pot As Double
            Dim gdn As Boolean
            ' Byte count and value filled in by each SCO_ReadDataCAN poll during potentiometer
            ' read-back.
            Dim num_byte_read As Integer
            Dim vardata As ULong
            Dim multiplier As Double
            ' Text that is shown in the current control's widget. It is set to "#" when the
            ' control cannot communicate or is not authorised.
            Dim risp As String = ""
            ' With the busy check enabled and ConnectionMode other than 2, nothing is refreshed,
            ' not even the strip chart. The plain And evaluates both operands.
            If BitSequenceConversion.BitSequenceHelper.IsBusyCheckEnabled And BitSequenceConversion.BitSequenceHelper.ConnectionMode <> 2 Then Exit Sub

            ' Walks only the controls cached for this window's WindowIndex. Each CTRL_WIN holds
            ' the device value, scaling, format and limits used below.
            For Each CTRL_WIN As CtrlWinClass In AppState.DisplayState.ControlCache(WindowIndex).Values
                ' Starts as the link-enabled flag. The cross-window scan below can clear it. It
                ' decides whether a potentiometer's value comes from the pointer or scaled
                ' full-scale value, or from the device.
                Dim test_power_output_vero_per_pot As Boolean = DeviceLink.DeviceLinkModule.LinkEnabled
                ' Local copy so the scan below can zero it for this pass without changing the
                ' control's own setting. A value of 1 replaces the device value with the control's
                ' default binary value, and it also allows a device write without gdn.
                Dim CustomPotSpedDefaultSeDisabAR As Short = CTRL_WIN.CustomPotSpedDefaultSeDisab

                ' Text controls skip all value handling but still reach the editor colour sync at
                ' the end of the loop.
                If CTRL_WIN.tipo <> CtrlTypeEnum.CTRL_TIPO_TESTO Then

                    ' On a frozen form every non-text control is authorised, so the held value
                    ' stays visible instead of the "#" placeholder.
                    If AppState.DisplayState.FormStates(WindowIndex).Frozen Then
                        CTRL_WIN.Autorizzato = True 'visualiizzo cmq il dato e non metto il trattino che lo va a sovrascrivere
                    Else
                        ' MEM controls need the CanSendMail flag and MEMDUMP controls need
                        ' CanExportData; every other type is authorised. An unauthorised control
                        ' gets "#" further down.
                        Select Case CTRL_WIN.tipo
                            Case CtrlTypeEnum.CTRL_TIPO_MEM
                                CTRL_WIN.Autorizzato = hMt90rerO9e4DGddxWvK.ManageAuthorizations.CanSendMail
                            Case CtrlTypeEnum.CTRL_TIPO_MEMDUMP
                                CTRL_WIN.Autorizzato = hMt90rerO9e4DGddxWvK.ManageAuthorizations.CanExportData
                            Case Else
                                CTRL_WIN.Autorizzato = True
                        End Select
                    End If

                    ' Only updatable controls are recomputed and redrawn; the others go straight
                    ' to the editor sync.
                    If CTRL_WIN.CtrlAggiornabile Then
                        Dim IS_ELF_VAR As Boolean = False
                        ' The ELF flag is looked up only when the control has a non-blank
                        ' measurement name; otherwise it stays False. Server node 0 is the only
                        ' node consulted anywhere in this method.
                        If Trim(CTRL_WIN.DbMisCompleto_get()) <> "" Then
                            IS_ELF_VAR = App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(CTRL_WIN.DbMisBasePuro_get()).ElfOriented
                        End If

                        ' Scratch engineering value reused by the potentiometer, gauge and LED
                        ' branches.
                        Dim dato_ing_prov As Double
                        Select Case CTRL_WIN.tipo

                            Case CtrlTypeEnum.CTRL_TIPO_POT

                                ' Byte width of the potentiometer variable, filtered by the ELF
                                ' flag. The same call is repeated in the later branches.
                                Dim NBytesVarPot As Integer = App.Devices.MdiController.ServerNodes(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(CTRL_WIN, IS_ELF_VAR)
                                ' Largest unsigned raw value for NBytesVarPot bytes, 256^N − 1;
                                ' for example, N = 2 gives 65535. It is used as the raw input to
                                ' GetScaledValue below.
                                multiplier = DeviceLink.DeviceLinkModule.RaiseToPower(256, NBytesVarPot) - 1

                                ' Slider 7 with the link enabled might drive the output. Before it
                                ' does, look for another potentiometer elsewhere that currently
                                ' owns the same variable.
                                If test_power_output_vero_per_pot Then
                                    If CTRL_WIN.PotSliderID = 7 Then
                                        ' The scan runs when this window is not the current one,
                                        ' or when this control is not its focused object. A
                                        ' focused control in the current window never scans.
                                        If WindowIndex <> ControlConfiguration.CalibrationWindowLoader.CurrentWindowIndex Or AppState.DisplayState.FormStates(WindowIndex).Oggetto_focusato <> CTRL_WIN.ID Then

                                            ' Visits every cached window, this one included,
                                            ' looking for a different potentiometer control that
                                            ' is the focused object of the current window.
                                            For Each THISwindowsMAPPING As Dictionary(Of Integer, CtrlWinClass) In AppState.DisplayState.ControlCache.Values
                                                For Each CTRL_WIN_Altro As CtrlWinClass In THISwindowsMAPPING.Values
                                                    ' Skips the control itself by its collection key.
                                                    If CTRL_WIN_Altro.MyKeyInCollection = CTRL_WIN.MyKeyInCollection Then
                                                        Continue For
                                                    End If
                                                    If CTRL_WIN_Altro.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then
                                                        ' A match needs the same read-only address (read
                                                        ' with the current IsTooltipShown flag) and the same
                                                        ' AskBaseCANId_Application_IDEFI in DevIDVAR.
                                                        If CTRL_WIN_Altro.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue() = CTRL_WIN.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue() Then
                                                            If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(CTRL_WIN_Altro.DbMisBasePuro_get()).AskBaseCANId_Application_IDEFI = App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(CTRL_WIN.DbMisBasePuro_get()).AskBaseCANId_Application_IDEFI Then 'UGUALE ID DBA
                                                                If CTRL_WIN_Altro.windowindex = ControlConfiguration.CalibrationWindowLoader.CurrentWindowIndex And AppState.DisplayState.FormStates(CTRL_WIN_Altro.windowindex).Oggetto_focusato = CTRL_WIN_Altro.ID Then
                                                                    ' A focused twin owns the value. This control then
                                                                    ' neither drives output nor sends its default, so
                                                                    ' the two never fight over one address. Exit For
                                                                    ' leaves only the inner loop.
                                                                    test_power_output_vero_per_pot = False
                                                                    CustomPotSpedDefaultSeDisabAR = 0
                                                                    Exit For
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                            Next
                                        End If
                                    End If
                                End If

                                ' Three sources: slider 7 driving takes the pointer position;
                                ' another slider with the link on takes the scaled full-scale
                                ' value; with the link off or overridden, the device value is
                                ' used.
                                If test_power_output_vero_per_pot Then
                                    If CTRL_WIN.PotSliderID = 7 Then
                                        ' The pointer is marked as user-changed and its position
                                        ' is read. gdn is forced True so the device-write step
                                        ' further down can send it.
                                        SetPointerUserChange(CTRL_WIN, True)
                                        val_da_visualizzare_per_pot = GetPointerValue(CTRL_WIN)
                                        gdn = True
                                    Else

                                        SetPointerUserChange(CTRL_WIN, False)
                                        ' And binds tighter than Or, so this is (ConnectionOpen
                                        ' And DataValid) Or Not InterfaceActive. For example, with
                                        ' the interface active but the connection closed, gdn is
                                        ' False.
                                        gdn = DeviceLink.DeviceLinkModule.ConnectionOpen And DeviceLink.DeviceLinkModule.DataValid Or Not DeviceLink.DeviceLinkModule.InterfaceActive
                                        If gdn = False Then
                                            ' Without good data, the module refreshes the
                                            ' potentiometer and its pointer value is shown. The
                                            ' GoTo then skips the scaled computation below.
                                            DeviceLink.DeviceLinkModule.UpdatePotentiometerValue(CTRL_WIN)
                                            val_da_visualizzare_per_pot = GetPointerValue(CTRL_WIN)
                                            GoTo fine_scrittura_potenziometro_f4
                                        End If
                                        dato_ing_prov = multiplier
                                        ' Scales the full-scale raw value. The limits are
                                        ' truncated to Integer by CInt before the call, so
                                        ' fractional limits lose their fraction.
                                        val_da_visualizzare_per_pot = DeviceLink.DeviceLinkModule.GetScaledValue(CTRL_WIN.PotSliderID, dato_ing_prov, CInt(GetMinLimit(CTRL_WIN)), CInt(GetMaxLimit(CTRL_WIN)), NBytesVarPot)
                                    End If
                                Else

                                    ' Link disabled, or the focused twin owns the variable: the
                                    ' value comes from the device, or from the default when the
                                    ' override is 1.
                                    SetPointerUserChange(CTRL_WIN, False)
                                    Dim dato_ulong As ULong = CTRL_WIN.Valore_ULONG_DaDevice
                                    If CustomPotSpedDefaultSeDisabAR = 1 Then
                                        dato_ulong = CTRL_WIN.CustomDatoDefaultInBinario_positivo
                                    End If
                                    If dato_ulong >= 0 Then
                                        If EvneZa.IsSigned(CTRL_WIN.RepresentationAndControlType) Then
                                            ' Signed representations reinterpret the raw ULong
                                            ' using the variable's CustomSize; unsigned ones
                                            ' convert straight to Double.
                                            val_da_visualizzare_per_pot = BitSequenceConversion.BitSequenceHelper.ToSignedValue(dato_ulong, CTRL_WIN.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown))
                                        Else
                                            val_da_visualizzare_per_pot = dato_ulong
                                        End If
                                    End If

                                End If

                        End Select


' Reached by normal flow after the Select, and by the GoTo when gdn is False.
fine_scrittura_potenziometro_f4:


                        'aggiornamento delle variabili digitali
                        Dim comunicazione_in_errore As Boolean
                        ' Formatting runs only when node 0 can be reached and the control is
                        ' authorised. Otherwise risp becomes "#" and comunicazione_in_errore is
                        ' True, which the LED and switch-state logic below read.
                        If CTRL_WIN.CanCommunicate(App.Devices.MdiController.ServerNodes(0)) And CTRL_WIN.Autorizzato Then
                            comunicazione_in_errore = False
                            Select Case CTRL_WIN.tipo
                                ' MIS and CALIBRAZIONE share FormatValue; MEM uses the fallback
                                ' formatter.
                                Case CtrlTypeEnum.CTRL_TIPO_MIS, CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE
                                    risp = FormatValue(CTRL_WIN)
                                Case CtrlTypeEnum.CTRL_TIPO_MEM
                                    risp = FormatValueWithFallback(CTRL_WIN)

                                Case CtrlTypeEnum.CTRL_TIPO_POT
                                    Dim NBytesVarPot As Integer = App.Devices.MdiController.ServerNodes(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(CTRL_WIN, IS_ELF_VAR)

                                    Dim limite_minimo_da_usare_potenziometro As Double
                                    Dim limite_massimo_da_usare_potenziometro As Double
                                    Dim valore_proveniente_da_potenziometro_prima_di_autoscale As Double
                                    ' Type 3 takes the Single/Double route here. Its clamp limits
                                    ' are the full Double range for 8 bytes and the full Single
                                    ' range otherwise, so the clamp only bounds the value to what
                                    ' the type can hold.
                                    If CTRL_WIN.DtbELFVarType = 3 Then
                                        If NBytesVarPot = 8 Then
                                            limite_minimo_da_usare_potenziometro = Double.MinValue
                                            limite_massimo_da_usare_potenziometro = Double.MaxValue
                                        Else
                                            limite_minimo_da_usare_potenziometro = Single.MinValue
                                            limite_massimo_da_usare_potenziometro = Single.MaxValue
                                        End If
                                    Else
                                        ' Integer types turn the unscaled custom min and max raw
                                        ' limits into engineering units with the same scaling as
                                        ' the value. ForcePositive and the signed flag receive the
                                        ' byte width.
                                        limite_minimo_da_usare_potenziometro = CTRL_WIN.CustomScaling.BintoingDouble_X(EvneZa.ForcePositive(CTRL_WIN.PotLimMinCustom_NOT_scaled, NBytesVarPot, EvneZa.IsSigned(CTRL_WIN.RepresentationAndControlType)), NBytesVarPot, EvneZa.IsSigned(CTRL_WIN.RepresentationAndControlType))
                                        limite_massimo_da_usare_potenziometro = CTRL_WIN.CustomScaling.BintoingDouble_X(EvneZa.ForcePositive(CTRL_WIN.PotLimMaxCustom_NOT_scaled, NBytesVarPot, EvneZa.IsSigned(CTRL_WIN.RepresentationAndControlType)), NBytesVarPot, EvneZa.IsSigned(CTRL_WIN.RepresentationAndControlType))
                                    End If


                                    ' Working copy, so the pointer value itself is not altered by
                                    ' the signed shift below.
                                    valore_proveniente_da_potenziometro_prima_di_autoscale = val_da_visualizzare_per_pot

                                    If CTRL_WIN.DtbELFVarType <> 3 Then
                                        If EvneZa.IsSigned(CTRL_WIN.RepresentationAndControlType) = True Then
                                            ' A negative signed value is moved into its unsigned
                                            ' bit pattern before scaling; for example, N = 2 and
                                            ' −1 give −1 + 65536 = 65535.
                                            If valore_proveniente_da_potenziometro_prima_di_autoscale < 0 Then valore_proveniente_da_potenziometro_prima_di_autoscale += (256 ^ NBytesVarPot)
                                        End If
                                        dato_ing_prov = CTRL_WIN.CustomScaling.BintoingDouble_X(valore_proveniente_da_potenziometro_prima_di_autoscale, NBytesVarPot, EvneZa.IsSigned(CTRL_WIN.RepresentationAndControlType))
                                    Else
                                        ' For floats, 8-byte variables scale in Double. Other
                                        ' widths go through CSng first, so the value is rounded to
                                        ' Single precision before scaling.
                                        If NBytesVarPot = 8 Then
                                            'N.B. ovviamente Byteto Double ritorna sempre in doppia precisione!
                                            dato_ing_prov = CTRL_WIN.CustomScaling.IngOrigToScaledIng_X_Double(valore_proveniente_da_potenziometro_prima_di_autoscale)
                                        Else
                                            dato_ing_prov = CTRL_WIN.CustomScaling.IngOrigToScaledIng_X_Single(CSng(valore_proveniente_da_potenziometro_prima_di_autoscale))
                                        End If
                                    End If

                                    ' Clamps into the limits worked out above; for example, limits
                                    ' 0..100 turn 120 into 100 and −5 into 0.
                                    If dato_ing_prov < limite_minimo_da_usare_potenziometro Then dato_ing_prov = limite_minimo_da_usare_potenziometro
                                    If dato_ing_prov > limite_massimo_da_usare_potenziometro Then dato_ing_prov = limite_massimo_da_usare_potenziometro

                                    ' dato_ing_scalato_bin is assigned on both the integer and
                                    ' float paths. The write and read-back check further down compare
                                    ' against it. Converting engineering to binary and back makes
                                    ' the shown value one the raw encoding can actually hold.
                                    If CTRL_WIN.DtbELFVarType <> 3 Then
                                        dato_ing_scalato_bin = CTRL_WIN.CustomScaling.Ingtobin_X(dato_ing_prov, NBytesVarPot, EvneZa.IsSigned(CTRL_WIN.RepresentationAndControlType), False)
                                        ' For integer types the stored engineering value is the
                                        ' round-tripped one, not the clamped dato_ing_prov, so the
                                        ' display matches what will be written.
                                        Dim dato_ing_scalato As Double = CTRL_WIN.CustomScaling.BintoingDouble_X(dato_ing_scalato_bin, NBytesVarPot, EvneZa.IsSigned(CTRL_WIN.RepresentationAndControlType))
                                        CTRL_WIN.Dato_ING_Scaled = dato_ing_scalato
                                        risp = NUM_to_STRINGA_formato(CTRL_WIN.Dato_ING_Scaled, CTRL_WIN.CustomFormat)
                                        ' While slider 7 drives the output, the raw value is
                                        ' remembered as a decimal string. Trim removes the leading
                                        ' space that Str puts before non-negative numbers.
                                        If test_power_output_vero_per_pot And CTRL_WIN.PotSliderID = 7 Then
                                            CTRL_WIN.LastF4ValorePotComeStringa_ING = Trim(Str(dato_ing_scalato_bin))
                                        End If
                                    Else
                                        Dim dato_ing_scalato_orig As Double
                                        If NBytesVarPot = 8 Then
                                            dato_ing_scalato_orig = CTRL_WIN.CustomScaling.IngToIng_Scaled_to_Orig_X_Double(dato_ing_prov, False)
                                            ' An 8-byte float's raw value is the IEEE 754 bit
                                            ' pattern of the Double, taken through BitConverter.
                                            dato_ing_scalato_bin = System.BitConverter.ToUInt64(System.BitConverter.GetBytes(dato_ing_scalato_orig), 0)
                                        Else
                                            dato_ing_scalato_orig = CTRL_WIN.CustomScaling.IngToIng_Scaled_to_Orig_X_Single(CSng(dato_ing_prov), False)
                                            ' A 4-byte float uses the Single's 32-bit pattern; for
                                            ' example, 1.0 gives &H3F800000.
                                            dato_ing_scalato_bin = System.BitConverter.ToUInt32(System.BitConverter.GetBytes(CSng(dato_ing_scalato_orig)), 0)
                                        End If
                                        ' For floats the clamped engineering value is stored as it
                                        ' is, not round-tripped.
                                        CTRL_WIN.Dato_ING_Scaled = dato_ing_prov
                                        risp = NUM_to_STRINGA_formato(CTRL_WIN.Dato_ING_Scaled, CTRL_WIN.CustomFormat)
                                        If test_power_output_vero_per_pot And CTRL_WIN.PotSliderID = 7 Then
                                            ' The "R" round-trip format keeps every digit of the
                                            ' original-scale value in the remembered string.
                                            CTRL_WIN.LastF4ValorePotComeStringa_ING = NUM_to_STRINGA_formato(dato_ing_scalato_orig, "R")
                                        End If
                                    End If

                                Case CtrlTypeEnum.CTRL_TIPO_GAUGE

                                    ' Gauges read the float device value and scale it when the
                                    ' type is 3. Otherwise they read the ULong value, apply
                                    ' ForcePositive at CustomSize width, and convert it to
                                    ' engineering units.
                                    If CTRL_WIN.DtbELFVarType = 3 Then
                                        dato_ing_prov = CTRL_WIN.Valore_FLOAT_DaDevice

                                        dato_ing_prov = CTRL_WIN.CustomScaling.IngOrigToScaledIng_X_Single(dato_ing_prov)
                                    Else
                                        dato_ing_prov = CTRL_WIN.Valore_ULONG_DaDevice

                                        dato_ing_prov = CTRL_WIN.CustomScaling.BintoingDouble_X(EvneZa.ForcePositive(dato_ing_prov, CTRL_WIN.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), EvneZa.IsSigned(CTRL_WIN.RepresentationAndControlType)), CTRL_WIN.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), EvneZa.IsSigned(CTRL_WIN.RepresentationAndControlType))
                                    End If

                                    CTRL_WIN.Dato_ING_Scaled = dato_ing_prov
                                    risp = NUM_to_STRINGA_formato(CTRL_WIN.Dato_ING_Scaled, CTRL_WIN.CustomFormat)

                                Case CtrlTypeEnum.CTRL_TIPO_LED

                                    ' LEDs get their engineering value the same way as gauges. It
                                    ' is used by the range mode below.
                                    If CTRL_WIN.DtbELFVarType = 3 Then
                                        dato_ing_prov = CTRL_WIN.Valore_FLOAT_DaDevice

                                        dato_ing_prov = CTRL_WIN.CustomScaling.IngOrigToScaledIng_X_Single(dato_ing_prov)
                                    Else
                                        dato_ing_prov = CTRL_WIN.Valore_ULONG_DaDevice

                                        dato_ing_prov = CTRL_WIN.CustomScaling.BintoingDouble_X(EvneZa.ForcePositive(dato_ing_prov, CTRL_WIN.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), EvneZa.IsSigned(CTRL_WIN.RepresentationAndControlType)), CTRL_WIN.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), EvneZa.IsSigned(CTRL_WIN.RepresentationAndControlType))
                                    End If

                                    CTRL_WIN.Dato_ING_Scaled = dato_ing_prov
                                    Dim rr As String = CTRL_WIN.CustomFormat
                                    ' LED formats T, B1 and B0 leave risp untouched, because the
                                    ' LED state below shows them; other formats get numeric text.
                                    If rr = "T" OrElse rr = "B1" OrElse rr = "B0" Then
                                    Else
                                        risp = NUM_to_STRINGA_formato(CTRL_WIN.Dato_ING_Scaled, CTRL_WIN.CustomFormat)
                                    End If

                                ' FIXED_TEXT and unhandled types format nothing, and risp keeps
                                ' whatever it already held.
                                Case CtrlTypeEnum.FIXED_TEXT

                                Case Else
                                    'caso comunque non gestito, non faccio niente.
                            End Select
                            ' The feature content of the control is refreshed in both the
                            ' formatted and the "#" branch.
                            Aggiorna_contenuto_features_var(CTRL_WIN)


                        Else
                            comunicazione_in_errore = True
                            ' Placeholder for a control that cannot communicate or is not
                            ' authorised.
                            risp = "#"
                            Aggiorna_contenuto_features_var(CTRL_WIN)
                        End If

                        'aggiornamento delle variabili numeriche (potenziometri inclusi: spin, analogici, bitmap, sliders graph Indicator)
                        If AppState.DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY Or AppState.DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                            Select Case CTRL_WIN.tipo
                                Case CtrlTypeEnum.CTRL_TIPO_POT
                                    ' This path covers output driving or the default override. It
                                    ' updates the text, the database value and the slider, and it
                                    ' may write the value to the device.
                                    If test_power_output_vero_per_pot Or CustomPotSpedDefaultSeDisabAR = 1 Then
                                        Dim val_potenziometro_convertito_da_unsigned_a_signed_per_pot As Double = val_da_visualizzare_per_pot
                                        Dim NBytesVarPot As Integer = App.Devices.MdiController.ServerNodes(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(CTRL_WIN, IS_ELF_VAR)
                                        If CTRL_WIN.DtbELFVarType <> 3 Then
                                            If EvneZa.IsSigned(CTRL_WIN.RepresentationAndControlType) Then
                                                ' Unsigned to signed for integer types: values at or
                                                ' above half the range lose the full range. For
                                                ' example, N = 1 and 200 give 200 − 256 = −56.
                                                If val_potenziometro_convertito_da_unsigned_a_signed_per_pot >= 256 ^ NBytesVarPot / 2 Then
                                                    val_potenziometro_convertito_da_unsigned_a_signed_per_pot -= 256 ^ NBytesVarPot
                                                End If
                                            End If
                                        End If
                                        Dim trovato_pot1 As Boolean
                                        Dim TXT_CONTROL_WIN_POT1 As Controllo_tipo_potenziometro = GetPotentiometerControl(CTRL_WIN.MyKeyInCollection, trovato_pot1)
                                        ' The text is set only when a potentiometer control exists
                                        ' for this key; the found flag is not consulted.
                                        If TXT_CONTROL_WIN_POT1 IsNot Nothing Then
                                            ' When UMisEn is positive, the auxiliary text follows
                                            ' the value after a single space.
                                            If CTRL_WIN.UMisEn > 0 Then
                                                SetPotentiometerText(TXT_CONTROL_WIN_POT1, PassThrough(risp & " " & CTRL_WIN.CustomAuxiliaryText))
                                            Else
                                                SetPotentiometerText(TXT_CONTROL_WIN_POT1, PassThrough(risp))
                                            End If

                                        End If
                                        WriteCtrlWinDBPotentialUltraVELOCE(CTRL_WIN, val_potenziometro_convertito_da_unsigned_a_signed_per_pot)
                                        AggiornaSliderPerPotENumeroValueWriter(CTRL_WIN, TXT_CONTROL_WIN_POT1)

                                        ' A write needs node 0 reachable, and either good data in
                                        ' gdn or the default override active.
                                        If (CTRL_WIN.CanCommunicate(App.Devices.MdiController.ServerNodes(0)) And gdn) Or (CTRL_WIN.CanCommunicate(App.Devices.MdiController.ServerNodes(0)) And CustomPotSpedDefaultSeDisabAR = 1) Then
                                            ' The device is written only when its last known raw
                                            ' value differs from the new one, so an unchanged
                                            ' value is not resent on every refresh.
                                            If CTRL_WIN.Valore_ULONG_DaDevice <> dato_ing_scalato_bin Then
                                                ' Writes the raw value at the control's address with
                                                ' its CustomSize width and the byte order that
                                                ' DevIDVAR's LSBMSB gives for this variable.
                                                App.Devices.MdiController.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(CTRL_WIN.DbMisBasePuro_get(), CTRL_WIN.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue(), dato_ing_scalato_bin, CTRL_WIN.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(CTRL_WIN.DbMisBasePuro_get()).LSBMSB)

                                                Dim DATIDDD() As Byte = {}
                                                ' Polls the variable until it reads back the written
                                                ' raw value or 500 ms of TickCount milliseconds have
                                                ' passed. The read always runs at least once.
                                                Dim start_time As Long = My.Computer.Clock.TickCount
                                                Do
                                                    App.Devices.MdiController.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(True, CTRL_WIN.DbMisBasePuro_get(), CTRL_WIN.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue(), CTRL_WIN.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), num_byte_read, vardata, DATIDDD)
                                                    If My.Computer.Clock.TickCount - start_time > 500 Then Exit Do
                                                Loop Until vardata = dato_ing_scalato_bin
                                                ' On a mismatch the value read back wins. It updates
                                                ' the database value, the stored ULong and the
                                                ' remembered string, so the next pass compares
                                                ' against what the device really holds.
                                                If vardata <> dato_ing_scalato_bin Then

                                                    Dim temp_as_double As Double = vardata
                                                    If EvneZa.IsSigned(CTRL_WIN.RepresentationAndControlType) Then
                                                        ' A signed representation reinterprets the read
                                                        ' value at the variable's CustomSize before it is
                                                        ' stored.
                                                        temp_as_double = BitSequenceConversion.BitSequenceHelper.ToSignedValue(vardata, CTRL_WIN.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown))
                                                    End If
                                                    WriteCtrlWinDBPotentialUltraVELOCE(CTRL_WIN, temp_as_double)
                                                    CTRL_WIN.Valore_ULONG_DaDevice = vardata
                                                    CTRL_WIN.LastF4ValorePotComeStringa_ING = Trim(Str(vardata))
                                                End If

                                            End If
                                        End If
                                    Else
                                        ' Without output and without the override, the value is
                                        ' only displayed. Nothing is written to the device.
                                        Dim val_potenziometro_convertito_da_unsigned_a_signed_per_pot As Double = val_da_visualizzare_per_pot
                                        Dim NBytesVarPot As Integer = App.Devices.MdiController.ServerNodes(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(CTRL_WIN, IS_ELF_VAR)
                                        ' Unlike the branch above, this sign conversion does not
                                        ' check DtbELFVarType.
                                        If EvneZa.IsSigned(CTRL_WIN.RepresentationAndControlType) Then
                                            If val_potenziometro_convertito_da_unsigned_a_signed_per_pot >= 256 ^ NBytesVarPot / 2 Then
                                                val_potenziometro_convertito_da_unsigned_a_signed_per_pot -= 256 ^ NBytesVarPot
                                            End If
                                        End If

                                        Dim trovato_pot2 As Boolean
                                        Dim TXT_CONTROL_WIN_POT2 As Controllo_tipo_potenziometro = GetPotentiometerControl(CTRL_WIN.MyKeyInCollection, trovato_pot2)

                                        ' Same text rule as above, with no Nothing check on the
                                        ' control.
                                        If CTRL_WIN.UMisEn > 0 Then
                                            SetPotentiometerText(TXT_CONTROL_WIN_POT2, PassThrough(risp & " " & CTRL_WIN.CustomAuxiliaryText))
                                        Else
                                            SetPotentiometerText(TXT_CONTROL_WIN_POT2, PassThrough(risp))
                                        End If

                                        WriteCtrlWinDBPotentialUltraVELOCE(CTRL_WIN, val_potenziometro_convertito_da_unsigned_a_signed_per_pot)
                                        AggiornaSliderPerPotENumeroValueWriter(CTRL_WIN, TXT_CONTROL_WIN_POT2)

                                    End If
                                    '------------------------------------------------------------------------------------------------------

                                Case CtrlTypeEnum.CTRL_TIPO_MEM
                                    Dim trovato_bitmap As Boolean
                                    ' MEM controls show their text. The switch state is evaluated
                                    ' only with the CanSendMail flag; otherwise the command is
                                    ' shown as Disabled and stored as Disabled.
                                    Dim TEXT_CONTROL_WIN_MIS3 As Controllo_tipo_misura = GetMeasureControl(CTRL_WIN.MyKeyInCollection, trovato_bitmap)
                                    SetMeasureText(TEXT_CONTROL_WIN_MIS3, PassThrough(risp))
                                    If hMt90rerO9e4DGddxWvK.ManageAuthorizations.CanSendMail Then
                                        CTRL_WIN.LastAssignedSwitchStatus = EvaluateControlState(CTRL_WIN, risp, comunicazione_in_errore)
                                    Else
                                        UpdateCommandImage(CTRL_WIN, BitOperation.Disabled)
                                        CTRL_WIN.LastAssignedSwitchStatus = BitOperation.Disabled
                                    End If
                                    ' Command visibility is refreshed whichever state was
                                    ' assigned.
                                    UpdateCommandVisibility(CTRL_WIN)

                                Case CtrlTypeEnum.CTRL_TIPO_GAUGE

                                    Dim trovato_indicatore As Boolean
                                    ' The gauge is fetched as a plain Control and cast to
                                    ' IGaugeControl for its value text.
                                    Dim temp_indicator_gauge_newvalue_str As Control = GetPlainControl(CTRL_WIN.MyKeyInCollection, trovato_indicatore)

                                    ' A gauge checks only CanCommunicate, not authorisation. When
                                    ' unreachable, its pointer drops to the minimum limit and its
                                    ' text shows "#".
                                    If CTRL_WIN.CanCommunicate(App.Devices.MdiController.ServerNodes(0)) = False Then
                                        SetGaugePointerValue(CTRL_WIN, CTRL_WIN.Custom_TEXTCONTROL_LimMinimum_ING_scaled)
                                        If (CType(temp_indicator_gauge_newvalue_str, ControlTypes.IGaugeControl)).MyGauge_ValueText <> "#" Then CType(temp_indicator_gauge_newvalue_str, ControlTypes.IGaugeControl).MyGauge_ValueText = "#"
                                        Aggiorna_contenuto_features_var(CTRL_WIN)
                                    Else
                                        SetGaugePointerValue(CTRL_WIN, CTRL_WIN.Dato_ING_Scaled)
                                        ' The value text is assigned only when it differs from
                                        ' risp.
                                        If (CType(temp_indicator_gauge_newvalue_str, ControlTypes.IGaugeControl)).MyGauge_ValueText <> risp Then CType(temp_indicator_gauge_newvalue_str, ControlTypes.IGaugeControl).MyGauge_ValueText = risp
                                        Aggiorna_contenuto_features_var(CTRL_WIN)
                                    End If

                                Case CtrlTypeEnum.CTRL_TIPO_MIS

                                    Dim trovato_spin As Boolean
                                    ' MIS and CALIBRAZIONE controls are handled identically: text,
                                    ' then switch state from risp and the error flag, then
                                    ' visibility.
                                    Dim TextCtrlWinSpin As Controllo_tipo_misura = GetMeasureControl(CTRL_WIN.MyKeyInCollection, trovato_spin)
                                    SetMeasureText(TextCtrlWinSpin, PassThrough(risp))
                                    CTRL_WIN.LastAssignedSwitchStatus = EvaluateControlState(CTRL_WIN, risp, comunicazione_in_errore)
                                    UpdateCommandVisibility(CTRL_WIN)

                                Case CtrlTypeEnum.CTRL_TIPO_CALIBRAZIONE

                                    Dim trovato_spin_avanzato As Boolean
                                    Dim TextCtrlWinSpinAvanzato As Controllo_tipo_misura = GetMeasureControl(CTRL_WIN.MyKeyInCollection, trovato_spin_avanzato)
                                    SetMeasureText(TextCtrlWinSpinAvanzato, PassThrough(risp))
                                    CTRL_WIN.LastAssignedSwitchStatus = EvaluateControlState(CTRL_WIN, risp, comunicazione_in_errore)
                                    UpdateCommandVisibility(CTRL_WIN)

                                Case CtrlTypeEnum.CTRL_TIPO_LED

                                    If comunicazione_in_errore Then
                                        ' A communication error turns the LED off whatever its
                                        ' format is.
                                        SetLedState(CTRL_WIN, False, False)
                                    Else
                                        If CTRL_WIN.CustomFormat = "T" Then
                                            ' T format: the hex data is decoded into half as many
                                            ' characters as there are hex digits. The LED is on
                                            ' only when the trimmed text equals the trimmed
                                            ' CustomTitle.
                                            risp = STRING_FROM_HEX(CTRL_WIN.DatoHex_Interpretato, CInt(Len(CTRL_WIN.DatoHex_Interpretato) / 2))
                                            If Trim(risp) = Trim(CTRL_WIN.CustomTitle) Then
                                                SetLedState(CTRL_WIN, True, False)
                                            Else
                                                SetLedState(CTRL_WIN, False, False)
                                            End If

                                        ElseIf CTRL_WIN.CustomFormat = "B1" Then

                                            ' The B1 value comes from the device ULong for
                                            ' representation 0. Otherwise the hex text is parsed,
                                            ' and a parse failure gives 0 after a debug print.
                                            Select Case CTRL_WIN.RepresentationAndControlType
                                                Case 0
                                                    valore_led = CTRL_WIN.Valore_ULONG_DaDevice
                                                Case Else
                                                    If CTRL_WIN.DatoHex_Interpretato <> "" Then
                                                        Try
                                                            valore_led = CDbl("&h" & CTRL_WIN.DatoHex_Interpretato)
                                                        Catch ex As Exception
                                                            SuperDebugPrint(ex.Message)
                                                            valore_led = 0
                                                        End Try
                                                    End If
                                            End Select
                                            If valore_led > 0 Then
                                                ' The LED is on when bit BitIndex is set. For
                                                ' example, a value of 5 (binary 101) with BitIndex 2
                                                ' gives mask 4 and 5 And 4 = 4, so the LED is on;
                                                ' BitIndex 1 turns it off.
                                                If (CULng(valore_led) And CULng(Math.Pow(2, CTRL_WIN.BitIndex))) = CULng(Math.Pow(2, CTRL_WIN.BitIndex)) Then
                                                    SetLedColor(CTRL_WIN, CTRL_WIN.LedColorID)
                                                    TurnLedOn(CTRL_WIN)
                                                Else
                                                    SetLedColor(CTRL_WIN, CTRL_WIN.LedColorID)
                                                    TurnLedOff(CTRL_WIN)
                                                End If
                                            Else
                                                ' Zero or negative values turn the LED off without
                                                ' testing any bit.
                                                SetLedColor(CTRL_WIN, CTRL_WIN.LedColorID)
                                                TurnLedOff(CTRL_WIN)
                                            End If


                                        ElseIf CTRL_WIN.CustomFormat = "B0" Then

                                            Select Case CTRL_WIN.RepresentationAndControlType
                                                Case 0
                                                    valore_led = CTRL_WIN.Valore_ULONG_DaDevice
                                                Case Else
                                                    If CTRL_WIN.DatoHex_Interpretato <> "" Then
                                                        Try
                                                            valore_led = CDbl("&h" & CTRL_WIN.DatoHex_Interpretato)
                                                        Catch ex As Exception
                                                            SuperDebugPrint(ex.Message)
                                                            valore_led = 0
                                                        End Try
                                                    End If
                                            End Select
                                            If valore_led > 0 Then
                                                ' B0 is the inverse: on when the bit is clear. For
                                                ' example, 5 with BitIndex 1 gives 5 And 2 = 0, so
                                                ' the LED is on.
                                                If (CULng(valore_led) And CULng(Math.Pow(2, CTRL_WIN.BitIndex))) = 0 Then
                                                    SetLedColor(CTRL_WIN, CTRL_WIN.LedColorID)
                                                    TurnLedOn(CTRL_WIN)
                                                Else
                                                    SetLedColor(CTRL_WIN, CTRL_WIN.LedColorID)
                                                    TurnLedOff(CTRL_WIN)
                                                End If

                                            Else
                                                SetLedColor(CTRL_WIN, CTRL_WIN.LedColorID)
                                                ' A value of 0 has every bit clear, so B0 lights the
                                                ' LED.
                                                TurnLedOn(CTRL_WIN)
                                            End If
                                        Else
                                            ' Range mode compares the scaled engineering value
                                            ' with LedLimMinIng and LedLimMaxIng.
                                            valore_led = CTRL_WIN.Dato_ING_Scaled

                                            If CTRL_WIN.LedLimMinIng < CTRL_WIN.LedLimMaxIng Then
                                                ' With min below max, the LED is on outside the
                                                ' limits. For example, with 60..80, a value of 85 is
                                                ' on and 70 is off.
                                                If valore_led < CTRL_WIN.LedLimMinIng Or valore_led > CTRL_WIN.LedLimMaxIng Then
                                                    SetLedColor(CTRL_WIN, CTRL_WIN.LedColorID)
                                                    TurnLedOn(CTRL_WIN)
                                                Else
                                                    ' At exactly the minimum the LED is on only with
                                                    ' LowerBound set, and at exactly the maximum only
                                                    ' with UpperBound set.
                                                    If (valore_led = CTRL_WIN.LedLimMinIng And CTRL_WIN.LowerBound) Or (valore_led = CTRL_WIN.LedLimMaxIng And CTRL_WIN.UpperBound) Then
                                                        SetLedColor(CTRL_WIN, CTRL_WIN.LedColorID)
                                                        TurnLedOn(CTRL_WIN)
                                                    Else
                                                        SetLedColor(CTRL_WIN, CTRL_WIN.LedColorID)
                                                        TurnLedOff(CTRL_WIN)
                                                    End If
                                                End If
                                            Else
                                                'caso a cui viene invertite il senso della cosa, es 80 rosso e 60 verde
                                                If valore_led < CTRL_WIN.LedLimMinIng And valore_led > CTRL_WIN.LedLimMaxIng Then
                                                    ' With min at or above max, the LED is on strictly
                                                    ' between the two. For example, min 80 and max 60
                                                    ' light it at 70 but not at 85.
                                                    SetLedColor(CTRL_WIN, CTRL_WIN.LedColorID)
                                                    TurnLedOn(CTRL_WIN)
                                                Else
                                                    ' The boundary flags are swapped here: LedLimMaxIng
                                                    ' uses LowerBound and LedLimMinIng uses UpperBound.
                                                    If (valore_led = CTRL_WIN.LedLimMaxIng And CTRL_WIN.LowerBound) Or (valore_led = CTRL_WIN.LedLimMinIng And CTRL_WIN.UpperBound) Then
                                                        SetLedColor(CTRL_WIN, CTRL_WIN.LedColorID)
                                                        TurnLedOn(CTRL_WIN)
                                                    Else
                                                        SetLedColor(CTRL_WIN, CTRL_WIN.LedColorID)
                                                        TurnLedOff(CTRL_WIN)
                                                    End If

                                                End If
                                            End If

                                        End If
                                    End If

                                Case CtrlTypeEnum.CTRL_TIPO_MEMDUMP

                                    ' An unauthorised or unreachable dump shows "#" as its hex
                                    ' data. The dump is then refreshed either way.
                                    If Not CTRL_WIN.Autorizzato Or Not CTRL_WIN.CanCommunicate(App.Devices.MdiController.ServerNodes(0)) Then
                                        CTRL_WIN.DatoHex_Interpretato = "#"
                                    End If

                                    RefreshMemoryDump(CTRL_WIN, True)

                                Case Else


                            End Select


                        End If
                    End If
                End If

                '9/1/2010 AGGIORNAMENTO SINCRONO
                If AppState.DisplayState.DisplayForms(WindowIndex)._editorsByKey.ContainsKey(CTRL_WIN.MyKeyInCollection) Then
                    ' This runs for every control, text and non-updatable ones included, whenever
                    ' an editor exists for its key. It compares the editor's text box with the
                    ' measure text box.
                    Dim ValueWriterTemp As ValueWriterClass = AppState.DisplayState.DisplayForms(WindowIndex)._editorsByKey(CTRL_WIN.MyKeyInCollection)
                    Dim TextHexFreedom As TextBox = ValueWriterTemp.EditFreedomTextBox
                    Dim SliderFreedom As Controllo_SliderDouble2 = ValueWriterTemp.EditFreedomSlider
                    Dim trovato_misura As Boolean
                    Dim WinNumeric As Controllo_tipo_misura = GetMeasureControl(CTRL_WIN.MyKeyInCollection, trovato_misura)
                    If trovato_misura Then
                        Dim valori_coincidono As Boolean = False
                        If TextHexFreedom IsNot Nothing Then
                            Select Case CTRL_WIN.RepresentationAndControlType
                                ' Representation 1024 compares the trimmed texts exactly. 768
                                ' turns both binary texts into hex first. Every other
                                ' representation compares them after a tolerant number parse.
                                Case 1024
                                    valori_coincidono = CType(WinNumeric.MyValue, TextBox).Text.Trim = TextHexFreedom.Text.Trim
                                Case 768
                                    valori_coincidono = ValTollerante_BinEsaDecSeparatori(BIN_TO_ESA(CType(WinNumeric.MyValue, TextBox).Text.Trim), False) = ValTollerante_BinEsaDecSeparatori(BIN_TO_ESA(TextHexFreedom.Text.Trim), False)
                                Case Else
                                    valori_coincidono = ValTollerante_BinEsaDecSeparatori(CType(WinNumeric.MyValue, TextBox).Text.Trim, False) = ValTollerante_BinEsaDecSeparatori(TextHexFreedom.Text.Trim, False)
                            End Select
                            If valori_coincidono Then
                                ' Matching values give a blue text box and differing values a red
                                ' one. The colour is assigned only when it changes.
                                If (TextHexFreedom.BackColor <> Color.Blue) Then TextHexFreedom.BackColor = Color.Blue
                            Else
                                If (TextHexFreedom.BackColor <> Color.Red) Then TextHexFreedom.BackColor = Color.Red
                                ' On a mismatch with the text box hidden, the slider is moved to
                                ' the current engineering value; the null-conditional call skips a
                                ' missing slider.
                                If (TextHexFreedom.Visible = False) Then SliderFreedom?.SetSlidingFreedomValueDouble(CTRL_WIN.Dato_ING_Scaled)
                            End If
                        End If
                    Else
                        ' When no measure control exists for the key, a debug marker is printed
                        ' and the colour is left as it is.
                        SuperDebugPrint("!")
                    End If


                End If

            Next

            ' After every control is done, the strip chart is refreshed, but only in the
            ' strip-chart sub-mode with ConnectionMode 2.
            If AppState.DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then
                If BitSequenceConversion.BitSequenceHelper.ConnectionMode = 2 Then
                    RealTimeStripChartObject.UpdateChartValues()
                End If
            End If

        End Sub

    End Class
End Namespace
