' Edits one calibration value, either by prompting the user in a loop or, in Modbus mode, by
' taking a supplied text, and returns the result through a ByRef parameter. Both edit routines
' follow the same path: build a prompt with description, optional label, range and unit, then read
' and parse the text. They clamp the value to the minimum and maximum, round-trip it through a
' ScaleConverter so it matches what the binary encoding can hold, and clamp again. A ByRef cancel
' flag tells the caller whether the original value was restored, and IsOutOfRange decides whether
' a clamp is announced with a toast on the given control.
Imports GallaNor
Imports GallaNor.MathModule
Imports GallaNor.CommonModuleAC
Imports LandaVik.StringModule
Imports App.Data
Imports App.Menus
Imports App.State
Imports DeviceHelpers
Imports InputDialogs

Namespace CalibrationGrid2
Partial Module CalibrationGridModule

#Region "Modifier ECT"
    'richiamo del modifier
    Public Sub EditCalibrationValue(ByVal e As Integer, ByVal m As System.Windows.Forms.Control, ByRef o As Double, ByVal s As String, ByVal x As String, ByVal y As OggettoDescrittoreClassFromDatabase, ByVal z As String, ByVal aj As String, ByVal ak As String, ByVal al As ScaleConverter, ByVal am As Double, ByVal an As Double, ByVal ao As Boolean, _
                              ByRef ap As Boolean, Optional ByVal aq As Boolean = False, Optional ByVal ar As String = "")
        ' The cancel flag is cleared first, so it is True on return only when the user escaped the
        ' input box.
        ap = False

        Dim qh As ULong
        ' Because o is ByRef and the caller sees every change, this copy is what gets put back
        ' when the box is cancelled.
        Dim qe As Double = o ' E' necessario salvare il valore
        Dim qf As String = ""

        qf = qf + MenuTextHelper.GetMenuItemText("CalibrationModifier", "INPUT_BOX_DESCRIPTION") & " " & x & vbCrLf & vbCrLf
        ' The label line appears only when the descriptor's tipondim is positive.
        If y.tipondim > 0 Then qf = qf + MenuTextHelper.GetMenuItemText("CalibrationModifier", "INPUT_BOX_LABEL") & " " & Trim(z) & vbCrLf & vbCrLf

        ' Both range ends are shown in the raw form the user types. Each limit is converted to a
        ' binary integer through the scaling of the descriptor's row at index 2, split into bytes
        ' of the variable's width and formatted by FormatRawValue, so the range and the default
        ' text use the same notation.
        Dim sa As String = FormatRawValue(e, y, ToBytesByWidth(y.riga(2).Scaling.Ingtobin_X(am, y.BytesSingolaVar, y.Signed, False), y.FloatValue, y.BytesSingolaVar))
        Dim sb As String = FormatRawValue(e, y, ToBytesByWidth(y.riga(2).Scaling.Ingtobin_X(an, y.BytesSingolaVar, y.Signed, False), y.FloatValue, y.BytesSingolaVar))
        qf = qf + MenuTextHelper.GetMenuItemText("CalibrationModifier", "INPUT_BOX_RANGE") & " (" & Trim(sa) & " ; " & Trim(sb) & ")" & vbCrLf & vbCrLf & MenuTextHelper.GetMenuItemText("CalibrationModifier", "INPUT_BOX_UNIT") & " " & ak

        ' Caller-supplied text, when present, is put above the whole prompt.
        If s <> "" Then qf = s + vbCrLf + qf

        Dim qi As String = y.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1) ' ID
        Dim qg As String = y.Notes
        ' The current value goes through the same conversion as the limits, so the box opens
        ' pre-filled in raw notation.
        Dim sd() As Byte = ToBytesByWidth(y.riga(2).Scaling.Ingtobin_X(o, y.BytesSingolaVar, y.Signed, False), y.FloatValue, y.BytesSingolaVar)
        Dim se As String = Trim(FormatRawValue(e, y, sd))
        Dim sf As Boolean

        If aq = False Then

            'Lancia il modifier 
            Do

                ' The box is shown again until a number is accepted or the user cancels; an empty
                ' answer falls through the loop and prompts again. The flag passed after the two
                ' False values is True only for representation 768.
                Dim sh As String = InputBoxHelper.ShowInputBox(qf, qi, qg, se, ap, False, False, y.Representation_for_256_type = 768, ApplicationState.GridSortDirection)
                ' On cancel the saved value is put back, and nothing is clamped or persisted.
                If ap = True Then
                    o = qe
                    Exit Sub
                End If

                If sh <> "" Then

                    ' sf is the parse-error flag; the value is accepted only when it stays False.
                    Dim si As Double = ValTollerante_BinEsaDecSeparatori(sh, sf)
                    ' The Double reading gives 0 without a flag for text that is no number; the Single one sets it.
                    If si = 0 AndAlso Not (ValidBinary(Trim(sh)) OrElse ValidEsa0x(Trim(sh)) OrElse ValidEsaFinalh(Trim(sh))) Then ValVirgoleSingle(Trim(sh), sf)

                    ' Check se il dato editabile e' segnato
                    If sf = False And ApplicationState.Calibrations(e).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename).LSBMSB = True And y.Representation_for_256_type = 512 Then

                        ' Input a segno
                        Dim sj As Byte() = ToBytesByWidth(si, y.FloatValue, y.BytesSingolaVar)
                        sh = Trim(FormatRawValue(e, y, sj))

                        ' Riconvertiamo il valore dell'editabile
                        si = ValTollerante_BinEsaDecSeparatori(sh, sf)
                    End If

                    ' Apart from cancelling, this is the only way out of the loop.
                    If sf = False Then
                        o = si
                        Exit Do
                    End If
                End If

            Loop

            ' Salva lo stato della griglia
            Call StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceName, "BinaryValueEditGrid", "SortDirection", ApplicationState.GridSortDirection, False, False)

            ' This is the typed value in raw notation, used in the first out-of-range message
            ' before o is changed.
            Dim sl As ULong = y.riga(2).Scaling.Ingtobin_X(o, y.BytesSingolaVar, y.Signed, False)
            Dim sk As String = FormatRawValue(e, y, ToBytesByWidth(sl, y.FloatValue, y.BytesSingolaVar))

            ' A value below the minimum by more than 1e-8 is clamped. The toast is shown only when
            ' IsOutOfRange also sees the difference at display precision, so a value that formats
            ' equal to the limit is clamped silently.
            If ConfrontoTollerante(o, GallaNor.MathModule.DirezioniCOnfronto.minore_, am, 0.00000001) Then

                If (IsOutOfRange(aj, o, am, an) = True) Then
                    DeviceUtilities.ShowToastOnControl(m, MenuTextHelper.GetMenuItemText("MsgBox", "MSG157", Trim(sk), Trim(sa), Trim(sb)))
                End If
                o = am
            End If

            If ConfrontoTollerante(o, GallaNor.MathModule.DirezioniCOnfronto.maggiore_, an, 0.00000001) Then

                If (IsOutOfRange(aj, o, am, an) = True) Then
                    DeviceUtilities.ShowToastOnControl(m, MenuTextHelper.GetMenuItemText("MsgBox", "MSG157", Trim(FORMATTA_VALORE(o, aj)), Trim(sa), Trim(sb)))
                End If
                o = an
            End If

            ' The value is round-tripped through the caller's converter with its own signed flag,
            ' so it becomes one the binary encoding can represent. That can move it past a limit,
            ' so both checks are repeated afterward.
            qh = al.Ingtobin_X(o, y.BytesSingolaVar, ao, False)
            o = al.BintoingDouble_X(qh, y.BytesSingolaVar, ao)

            If ConfrontoTollerante(o, GallaNor.MathModule.DirezioniCOnfronto.minore_, am, 0.00000001) Then

                If (IsOutOfRange(aj, o, am, an) = True) Then
                    DeviceUtilities.ShowToastOnControl(m, MenuTextHelper.GetMenuItemText("MsgBox", "MSG157", Trim(FORMATTA_VALORE(o, aj)), Trim(sa), Trim(sb)))
                End If
                o = am
            End If

            If ConfrontoTollerante(o, GallaNor.MathModule.DirezioniCOnfronto.maggiore_, an, 0.00000001) Then

                If (IsOutOfRange(aj, o, am, an) = True) Then
                    DeviceUtilities.ShowToastOnControl(m, MenuTextHelper.GetMenuItemText("MsgBox", "MSG157", Trim(FORMATTA_VALORE(o, aj)), Trim(sa), Trim(sb)))
                End If
                o = an
            End If
        Else
            'Lanciato dal protocollo ModBus e' una sorta di check bound sulla double data in input nella funcizione setcallback
            o = Val(ar)
            ' In the Modbus path there is no prompt and no toast. Val reads the leading number of
            ' the text, so unparsable text becomes 0 before the clamp, and plain comparisons
            ' without tolerance are used.
            If o < am Then
                o = am
            ElseIf o > an Then
                o = an
            End If
            ' This is the same quantizing round-trip and second clamp as in the interactive path.
            qh = al.Ingtobin_X(o, y.BytesSingolaVar, ao, False)
            o = al.BintoingDouble_X(qh, y.BytesSingolaVar, ao)

            'Chiaro che non richiama il modifictore 

            If o < am Then
                o = am
            ElseIf o > an Then
                o = an
            End If
        End If

    End Sub

    'richiamo del modifier per i BIT
    Public Sub EditCalibrationBitValue(ByVal e As System.Windows.Forms.Control, ByRef m As Double, ByVal o As Byte, ByVal s As String, ByVal x As OggettoDescrittoreClassFromDatabase, ByVal y As String, ByVal z As String, ByVal aj As String, ByVal ak As ScaleConverter, ByVal al As Double, ByVal am As Double, ByVal an As Boolean, _
                          ByRef ao As Boolean, Optional ByVal ap As Boolean = False, Optional ByVal aq As String = "")

        ' The flag is cleared first, so True on return means the edit was abandoned.
        ao = False
        Dim ar As Byte

        Dim at As Double = m ' E' necessario salvare il valore per ripristinarlo nel caso che l'utente abbia interrotto
        Dim qf As String = ""
        qf = qf + MenuTextHelper.GetMenuItemText("CalibrationModifier", "INPUT_BOX_DESCRIPTION") & " " & s & vbCrLf & vbCrLf
        If x.tipondim > 0 Then qf = qf + MenuTextHelper.GetMenuItemText("CalibrationModifier", "INPUT_BOX_LABEL") & " " & Trim(y) & vbCrLf & vbCrLf

        ' Unlike EditCalibrationValue, the range here and the default text below use
        ' FORMATTA_VALORE with format z, not the raw byte notation.
        qf = qf + MenuTextHelper.GetMenuItemText("CalibrationModifier", "INPUT_BOX_RANGE") & " (" & Trim(FORMATTA_VALORE(al, z)) & " ; " & Trim(FORMATTA_VALORE(am, z)) & ")" & vbCrLf & vbCrLf & MenuTextHelper.GetMenuItemText("CalibrationModifier", "INPUT_BOX_UNIT") & " " & aj

        Dim ay As String = x.DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1) ' ID
        Dim az As String = x.Notes
        Dim sp As String = Trim(FORMATTA_VALORE(m, z))
        If ap = False Then
            Dim qe As String

            ' The box is shown once, with no retry loop.
            qe = InputBoxHelper.ShowInputBox(qf, ay, az, sp, ao, False, False, False, ApplicationState.GridSortDirection)
            If ao = True Then
                m = at
                Exit Sub
            End If

            If qe <> "" Then
                ' Text that cannot be parsed is treated like Escape.
                Dim sq As Boolean
                m = ValTollerante_BinEsaDecSeparatori(qe, sq) 'trasformo in double il dato
                ' The Double reading gives 0 without a flag for text that is no number; the Single one sets it.
                If m = 0 AndAlso Not (ValidBinary(Trim(qe)) OrElse ValidEsa0x(Trim(qe)) OrElse ValidEsaFinalh(Trim(qe))) Then ValVirgoleSingle(Trim(qe), sq)
                ' A parse error aborts like Escape: the cancel flag is set and the original value
                ' restored.
                If sq = True Then
                    ao = True
                    m = at
                    Exit Sub
                End If
                ' Clamping mirrors EditCalibrationValue, with a tolerance of 1e-8 and a toast only
                ' when the difference shows at display precision.
                If ConfrontoTollerante(m, GallaNor.MathModule.DirezioniCOnfronto.minore_, al, 0.00000001) Then

                    If (IsOutOfRange(z, m, al, am) = True) Then
                        DeviceUtilities.ShowToastOnControl(e, MenuTextHelper.GetMenuItemText("MsgBox", "MSG157", Trim(FORMATTA_VALORE(m, z)), Trim(FORMATTA_VALORE(al, z)), Trim(FORMATTA_VALORE(am, z))))
                    End If
                    m = al
                End If

                If ConfrontoTollerante(m, GallaNor.MathModule.DirezioniCOnfronto.maggiore_, am, 0.00000001) Then

                    If (IsOutOfRange(z, m, al, am) = True) Then
                        DeviceUtilities.ShowToastOnControl(e, MenuTextHelper.GetMenuItemText("MsgBox", "MSG157", Trim(FORMATTA_VALORE(m, z)), Trim(FORMATTA_VALORE(al, z)), Trim(FORMATTA_VALORE(am, z))))
                    End If
                    m = am
                End If
                ' The value is converted to a bit pattern and back with the Byte o and the flag
                ' an, which snaps it to what the bit field can hold; the bounds are then checked
                ' again.
                ar = ak.Ingtobin_edit_bit(m, o, an)
                m = ak.Bintoing_edit_bit(ar, o, an)
                If ConfrontoTollerante(m, GallaNor.MathModule.DirezioniCOnfronto.minore_, al, 0.00000001) Then

                    If (IsOutOfRange(z, m, al, am) = True) Then
                        DeviceUtilities.ShowToastOnControl(e, MenuTextHelper.GetMenuItemText("MsgBox", "MSG157", Trim(FORMATTA_VALORE(m, z)), Trim(FORMATTA_VALORE(al, z)), Trim(FORMATTA_VALORE(am, z))))
                    End If
                    m = al
                End If

                If ConfrontoTollerante(m, GallaNor.MathModule.DirezioniCOnfronto.maggiore_, am, 0.00000001) Then

                    If (IsOutOfRange(z, m, al, am) = True) Then
                        DeviceUtilities.ShowToastOnControl(e, MenuTextHelper.GetMenuItemText("MsgBox", "MSG157", Trim(FORMATTA_VALORE(m, z)), Trim(FORMATTA_VALORE(al, z)), Trim(FORMATTA_VALORE(am, z))))
                    End If
                    m = am
                End If

            Else
                ' Uscita con escape
                ao = True
                ' An empty answer counts as Escape here, whereas EditCalibrationValue prompts
                ' again.
                m = at
            End If
        Else
            'Lanciato dal protocollo ModBus e' una sorta di check bound sulla double data in input nella funcizione setcallback
            m = Val(aq)
            ' The Modbus path works as in EditCalibrationValue: Val of the text, a plain clamp,
            ' the bit round-trip and a second clamp, with no toast.
            If m < al Then
                m = al
            ElseIf m > am Then
                m = am
            End If
            ar = ak.Ingtobin_edit_bit(m, o, an)
            m = ak.Bintoing_edit_bit(ar, o, an)
            If m < al Then
                m = al
            ElseIf m > am Then
                m = am
            End If

        End If
    End Sub


    ''' <summary>
    ''' Compares the value to both limits after formatting each with format e and reading it back
    ''' with Val, so the test works at display precision. For example, if the format rounds to two
    ''' decimals, m = 0.999 and o = 1 both read back as 1, so the result is False.
    ''' </summary>
    Public Function IsOutOfRange(ByVal e As String, ByVal m As Double, ByVal o As Double, ByVal s As Double) As Boolean
        Try
            IsOutOfRange = (Val(FORMATTA_VALORE(m, e)) < Val(FORMATTA_VALORE(o, e)) Or Val(FORMATTA_VALORE(m, e)) > Val(FORMATTA_VALORE(s, e)))
        Catch ex As Exception
            ' Any failure in formatting or parsing is logged and counted as out of range, so the
            ' caller still shows its toast.
            SuperDebugPrint(ex.Message)
            Return True
        End Try
    End Function

#End Region

End Module
End Namespace
