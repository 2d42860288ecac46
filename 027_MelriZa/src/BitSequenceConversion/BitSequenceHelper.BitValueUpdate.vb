' Remaps selected bits of a control's value into a packed, contiguous number. Positions listed in
' the control's BitSequence are copied into a dot-grouped binary string, padded to the variable's
' byte width, converted to hex and parsed back into Valore_ULONG_DaDevice. The source is the
' device value when it is positive, else DatoHex_Originale.
Imports System.Math
Imports TalvaLor
Imports ECTBaseClassLibrary.Utility
Imports VallaLin
Imports ECTCommLibrary.CtrlWinClass
Imports ECTDbClassLibrary
Imports GallaNor
Imports LandaVik.StringModule

Namespace BitSequenceConversion
Partial Module BitSequenceHelper


    ''' <summary>
    ''' Rewrites the control's hex and numeric fields in place; the result depends on the current
    ''' Valore_ULONG_DaDevice, so calling it again re-extracts from the already packed value.
    ''' </summary>
    Public Sub UpdateValueFromBits(ByVal Ctrl As VallaLin.CtrlWinClass)
        Dim bitposition() As String
        Dim inipos As Integer
        Dim offs As Integer
        Dim CtrlBits As String
        Dim CtrlValue As String
        Dim i As Integer
        Dim j As Integer

        ' A blank BitSequence leaves the control untouched; a non-numeric entry makes CInt throw.
        If Trim(Ctrl.BitSequence) <> "" Then
            bitposition = Split(Ctrl.BitSequence, ",")

            If Ctrl.Valore_ULONG_DaDevice > 0 Then
                'Dalla risposta al comando alla pagina:
                CtrlBits = "b"
                ' CtrlValue keeps the most recently extracted bit, used below as padding.
                CtrlValue = ""
                offs = 0
                ' A width of zero or less skips all processing, leaving the fields unchanged.
                Dim sizeinbyte As Integer = Ctrl.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown)
                If sizeinbyte > 0 Then
                    For i = 0 To bitposition.Length - 1
                        ' Digits are prepended, so the string grows leftward; a "." goes in after
                        ' every four digits.
                        If offs = 4 Then
                            CtrlBits = "." & CtrlBits
                            offs = 0
                        End If
                        ' The first listed position lands rightmost, just left of "b". For
                        ' example, "3,5" with bit 3 set and bit 5 clear gives "01b".
                        inipos = CInt(bitposition(i))
                        If Bit_on(Ctrl.Valore_ULONG_DaDevice, inipos) Then
                            CtrlBits = "1" & CtrlBits
                            CtrlValue = "1"
                        Else
                            CtrlBits = "0" & CtrlBits
                            CtrlValue = "0"
                        End If
                        offs += 1
                    Next
                    ' Pads up to sizeinbyte*8 digits; if more positions are listed than fit, no
                    ' padding is added. For one byte, "01b" becomes "0000.0001b".
                    For j = bitposition.Length To sizeinbyte * 8 - 1
                        If offs = 4 Then
                            CtrlBits = "." & CtrlBits
                            offs = 0
                        End If
                        Select Case Ctrl.RepresentationAndControlType
                            ' Type 256 repeats the last extracted bit into the upper digits, so
                            ' "10b" becomes "1111.1110b" instead of "0000.0010b".
                            Case 256
                                CtrlBits = CtrlValue & CtrlBits
                            Case Else
                                CtrlBits = "0" & CtrlBits
                        End Select
                        offs += 1
                    Next
                    'Porto CtrlBits alla notazione HEX:
                    Ctrl.DatoHex_Interpretato = BIN_TO_ESA(CtrlBits)
                    ' Forces "0" so the CULng parse below gets at least one hex digit.
                    If Ctrl.DatoHex_Interpretato = "" Then
                        Ctrl.DatoHex_Interpretato = "0"
                    End If
                    'Mostro anche il campo numerico del valore:
                    Ctrl.Valore_ULONG_DaDevice = CULng("&h" & Ctrl.DatoHex_Interpretato)
                End If
            Else
                ' Used only when the device value is zero; an empty original hex means nothing is
                ' updated.
                If Ctrl.DatoHex_Originale <> "" Then
                    Dim TarVal8 As ULong
                    TarVal8 = CULng("&h" & Ctrl.DatoHex_Originale)

                    'Dalla risposta al comando alla pagina:
                    CtrlBits = "b"
                    CtrlValue = ""
                    offs = 0
                    Dim sizeinbyte As Integer = Ctrl.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown)
                    If sizeinbyte > 0 Then
                        For i = 0 To bitposition.Length - 1
                            If offs = 4 Then
                                CtrlBits = "." & CtrlBits
                                offs = 0
                            End If
                            inipos = CInt(bitposition(i))
                            If Bit_on(TarVal8, inipos) Then
                                CtrlBits = "1" & CtrlBits
                                CtrlValue = "1"
                            Else
                                CtrlBits = "0" & CtrlBits
                                CtrlValue = "0"
                            End If
                            offs += 1
                        Next
                        For j = bitposition.Length To sizeinbyte * 8 - 1
                            If offs = 4 Then
                                CtrlBits = "." & CtrlBits
                                offs = 0
                            End If
                            Select Case Ctrl.RepresentationAndControlType
                                Case 256
                                    CtrlBits = CtrlValue & CtrlBits
                                Case Else
                                    CtrlBits = "0" & CtrlBits
                            End Select
                            offs += 1
                        Next
                        'Porto CtrlBits alla notazione HEX:
                        Ctrl.DatoHex_Interpretato = BIN_TO_ESA(CtrlBits)
                        'Mostro anche il campo numerico del valore:
                        If ValidEsa0x("0x" & Ctrl.DatoHex_Interpretato) Then
                            ' Unlike the device branch, an invalid or empty converted hex leaves
                            ' the numeric value as it was rather than defaulting to zero.
                            Ctrl.Valore_ULONG_DaDevice = CULng("&h" & Ctrl.DatoHex_Interpretato)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

End Module
End Namespace
