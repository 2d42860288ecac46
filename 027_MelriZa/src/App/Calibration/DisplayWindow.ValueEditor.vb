' Handles the in-place editing of calibration values in this display window. Key presses from
' editor text boxes and sliders are routed to KeyAction_FormulaEditor, which steps the slider on
' '+' or '-', queues a write on Enter and closes the editors on Escape. HandleCursorKeys moves the
' caret. When focus leaves an editor, CommitEditorText runs ApplyEditorValue, which checks the
' text with ValidateAndConvertInput and moves the linked slider to the normalized value.
' ValidateAndConvertInput parses the text according to the control's representation code, checks
' limits and byte size, and builds a "0x" hex string. QueueWrite and the Enter path share
' _pendingWrites and _valueWriterTimer, and drain the queue through WritePendingCalibration.
Imports System.IO
Imports System.Numerics
Imports System.Text
Imports VallaLin
Imports LandaVik
Imports GallaNor
Imports MelriZa
Imports App.Devices
Imports AppState
Imports ControlConfiguration
Imports StreamCopy

Namespace App.Calibration
Partial Friend Class DisplayWindow

#Region "struct ActualBook"

    ''' <summary>
    ''' Scans this window's cached controls and, for each updatable control whose DbMisCompleto_get
    ''' names a file, overwrites all four ByRef outputs. The last matching control in dictionary
    ''' order therefore wins, and if none match the caller's values are left untouched.
    ''' ActualBase_FullPath receives only the extension-less file name of DbMisBase_get, while
    ''' Ini_FullPath receives DbMisBase_get as it is.
    ''' </summary>
    Public Sub GetUpdatableFileNames(ByRef ActualBase_FullPath As String, ByRef Ini_FullPath As String, ByRef act_vn As String, ByRef Actual_FullPath As String)
        Dim pstr As String
        'Questa sezione copia su variabili del form tutti i dati riguardanti la BASE che serve se si lavora in rete
        For Each dtbctrl As CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
            If dtbctrl.CtrlAggiornabile Then 'trascuro i controlli che sono solo scrittura
                ' The trimmed copy is used only for the blank test; the assignments below use the
                ' untrimmed value.
                pstr = Trim(dtbctrl.DbMisCompleto_get)
                If pstr = "" Then
                Else
                    If Path.GetFileNameWithoutExtension(dtbctrl.DbMisCompleto_get) <> "" Then
                        act_vn = Path.GetFileNameWithoutExtension(dtbctrl.DbMisCompleto_get) 'copio su actual  per leggere tutto si apre actual
                        Actual_FullPath = dtbctrl.DbMisCompleto_get
                        ActualBase_FullPath = Path.GetFileNameWithoutExtension(dtbctrl.DbMisBase_get)
                        Ini_FullPath = dtbctrl.DbMisBase_get
                    End If
                End If
            End If
        Next dtbctrl
    End Sub
#End Region


#Region "Eventi"


    ''' <summary>
    ''' The sender's Tag holds the key of the edited control; if a control with that key is found,
    ''' its editors are closed through DisableFreedomEditors.
    ''' </summary>
    Public Sub OnTagTextBoxValidating(sender As Object, e As EventArgs)
        'QUI UN VALORE DA EDITARE E' STATO SELEZIONATO
        Dim trovata As Boolean = False

        Dim actu_DBctrl As CtrlWinClass = CalibrationWindowLoader.FindCtrlByKey(Convert.ToString(CType(sender, TextBox).Tag), trovata)
        If trovata Then
            DisableFreedomEditors(actu_DBctrl, Nothing, False)
        End If
    End Sub


    ''' <summary>
    ''' The sender is a child control inside a Controllo_SliderDouble2, so its Parent is cast to
    ''' reach the slider, whose ControlKey selects the editor pair in the shared key handler.
    ''' </summary>
    Public Sub OnSliderKeyPress(sender As Object, e As KeyPressEventArgs)
        Dim overrideKeyDefaultBehaviour As Boolean = False
        Dim AscUni As Integer
        AscUni = ASCUnicode(e.KeyChar)


        Dim SLD As Controllo_SliderDouble2 = CType(CType(sender, Control).Parent, Controllo_SliderDouble2)
        KeyAction_FormulaEditor(SLD.ControlKey, AscUni, overrideKeyDefaultBehaviour)

        ' When the handler has already acted on the key, KeyChar is replaced with ChrUNICODE(0) so
        ' the typed character is not kept as typed.
        If overrideKeyDefaultBehaviour Then
            e.KeyChar = ChrUNICODE(0)
        End If
    End Sub

    ''' <summary>
    ''' Text box variant of the same flow: the control key comes from the box's Tag instead of a
    ''' parent slider.
    ''' </summary>
    Public Sub OnTextBoxKeyPress(sender As Object, e As KeyPressEventArgs)
        Dim overrideKeyDefaultBehaviour As Boolean = False
        Dim AscUni As Integer
        AscUni = ASCUnicode(e.KeyChar)

        Dim TBX As TextBox = CType(sender, TextBox)
        Dim ctrlKey As String = CType(TBX.Tag, String)
        KeyAction_FormulaEditor(ctrlKey, AscUni, overrideKeyDefaultBehaviour)

        If overrideKeyDefaultBehaviour Then
            e.KeyChar = ChrUNICODE(0)
        End If
    End Sub


    ''' <summary>
    ''' Shared key logic for a slider and text box pair registered in _editorsByKey under ctrlKey.
    ''' The bound control is looked up again from the text box Tag, not from ctrlKey. overrideKey is
    ''' reset only after both lookups succeed, so on an early exit it keeps the caller's value,
    ''' which both callers set to False. Example: typing '+' arrives as AscUni 43.
    ''' </summary>
    Public Sub KeyAction_FormulaEditor(ByVal ctrlKey As String, AscUni As Integer, ByRef overrideKey As Boolean)
        If Not _editorsByKey.ContainsKey(ctrlKey) Then
            Exit Sub
        End If

        Dim SLD As Controllo_SliderDouble2 = _editorsByKey(ctrlKey).EditFreedomSlider
        Dim TBX As TextBox = _editorsByKey(ctrlKey).EditFreedomTextBox

        Dim trovata As Boolean = False

        Dim actu_DBctrl As CtrlWinClass = CalibrationWindowLoader.FindCtrlByKey(Convert.ToString(TBX.Tag), trovata)
        If Not trovata Then Exit Sub

        overrideKey = False

        '_______________________________________________________________________________________________________________________________

        '+, -, Enter, Esc
        If HasEnabledValueWriter() Then
            ' Keys are handled only while HasEnabledValueWriter reports an enabled writer;
            ' otherwise every key passes through unchanged.
            Select Case AscUni
                ' This is the character code for '+', from the numeric keypad and the main keyboard.
                Case 43 'valori per tastiera numerica e per tastiera normale
                    ' An empty box ignores '+'. If the slider is hidden, overrideKey stays False
                    ' and the '+' is typed normally.
                    If TBX.TextLength = 0 Then Exit Sub
                    If SLD.Visible Then
                        ' Holding Shift passes True to Incrementa. The slider's new binary value
                        ' is then pushed through ApplySliderValue as an Integer.
                        SLD.Incrementa(My.Computer.Keyboard.ShiftKeyDown)
                        ApplySliderValue(SLD, CInt(SLD.GetSlidingFreedomValueBin()))
                        overrideKey = True
                    End If

                ' 45 is '-', the mirror of the '+' case, using Decrementa.
                Case 45
                    If TBX.TextLength = 0 Then Exit Sub
                    If SLD.Visible Then
                        SLD.Decrementa(My.Computer.Keyboard.ShiftKeyDown)
                        ApplySliderValue(SLD, CInt(SLD.GetSlidingFreedomValueBin()))
                        overrideKey = True
                    End If

                ' Enter writes the current text. The timer is stopped first so that the queue is
                ' drained here rather than by the timer. Because the timer is now off, QueueWrite
                ' itself drains the queue, and the loop below repeats WritePendingCalibration
                ' until it returns False. The Enter key is not overridden, and the timer is not
                ' re-enabled here.
                Case 13 '"<Return>", vbKeyReturn
                    Dim tsk As String = TBX.Text
                    _valueWriterTimer.Enabled = False 'in ogni caso stoppa l'update automatico che stavi eseguendo

                    QueueWrite(actu_DBctrl, tsk) ' QUI SCRIVIAMO IL VALORE QUANDO DIGITIAMO IL RETURN
                    Do : Loop Until Not WritePendingCalibration() ' sfruttiamo la fase di attesa per far scrivere il valore editato

                ' Keys.Escape is 27, the same code as the escape character, so it can be compared
                ' with AscUni.
                Case Keys.Escape
                    DisableFreedomEditors(actu_DBctrl, Nothing, False)
            End Select
        End If
    End Sub


    Public Sub OnEditorKeyDown(sender As Object, e As KeyEventArgs)
    End Sub


    ''' <summary>
    ''' Moves the caret one position and collapses any selection, and only while a value writer is
    ''' enabled. Left places the caret one before the selection end, so SelectionStart 2 with Length
    ''' 3 leaves the caret at 4. The guards keep the target within 0..TextLength, and exceptions are
    ''' only logged.
    ''' </summary>
    Public Sub HandleCursorKeys(sender As Object, e As KeyEventArgs)
        If HasEnabledValueWriter() = False Then Exit Sub

        Dim TBX As TextBox = CType(sender, TextBox)
        Dim ctrlKey As String = CType(TBX.Tag, String)

        Select Case e.KeyCode
            Case Keys.Left
                If (TBX.SelectionStart + TBX.SelectionLength) > 0 Then
                    Try
                        TBX.SelectionStart = (TBX.SelectionStart + TBX.SelectionLength - 1)
                        TBX.SelectionLength = 0
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                End If

            ' Right places the caret one after the selection end; the guard stops it at
            ' TextLength.
            Case Keys.Right
                If (TBX.SelectionStart + TBX.SelectionLength) < TBX.TextLength Then
                    Try
                        TBX.SelectionStart = (TBX.SelectionStart + TBX.SelectionLength + 1)
                        TBX.SelectionLength = 0
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                End If

            Case Keys.Home
                TBX.SelectionStart = 0
                TBX.SelectionLength = 0

            Case Keys.End
                ' The length is cleared before the start moves to the end of the text, so the
                ' caret lands at TextLength with nothing selected.
                TBX.SelectionLength = 0
                TBX.SelectionStart = TBX.TextLength
        End Select
    End Sub
    ''' <summary>
    ''' Leaving the editor commits its text in the same way as an explicit CommitEditorText call.
    ''' </summary>
    Public Sub OnEditorLeave(sender As Object, e As EventArgs)
        CommitEditorText(CType(sender, TextBox))
    End Sub

    ''' <summary>
    ''' Does nothing unless a value writer is enabled.
    ''' </summary>
    Public Sub CommitEditorText(ByVal TBX As TextBox)
        If HasEnabledValueWriter() = False Then Exit Sub
        ApplyEditorValue(TBX)
    End Sub

    ''' <summary>
    ''' Checks the text without writing: write_enable is False, so no toast appears and no write is
    ''' queued. It only moves the linked slider. The step runs when the page shows a single item,
    ''' unless the control has CustomSliderManagement, in which case SliderChangeInstantlyApplied
    ''' decides.
    ''' </summary>
    Private Sub ApplyEditorValue(ByVal TBX As TextBox)

        Dim val_STR As String = TBX.Text

        Dim val_DEC As Decimal
        Dim val_HEX As String = ""
        Dim str_out As String = ""

        Dim trovata As Boolean = False

        Dim actu_DBctrl As CtrlWinClass = CalibrationWindowLoader.FindCtrlByKey(Convert.ToString(TBX.Tag), trovata)
        If Not trovata Then Exit Sub

        Dim ShouldApplyVariableWrite As Boolean = (DisplayState.ItemsPerPage = 1)
        If actu_DBctrl.CustomSliderManagement Then
            ShouldApplyVariableWrite = actu_DBctrl.SliderChangeInstantlyApplied
        End If

        If ShouldApplyVariableWrite Then

            Dim retval = ValidateAndConvertInput(actu_DBctrl, val_STR, False, val_DEC, val_HEX, str_out)
            If retval Then
                'porta lo slider associato al valore corretto (troncato)
                If _editorsByKey.ContainsKey(actu_DBctrl.MyKeyInCollection) Then
                    Dim associatedSlider As Controllo_SliderDouble2 = _editorsByKey(actu_DBctrl.MyKeyInCollection).EditFreedomSlider
                    If associatedSlider IsNot Nothing Then
                        ' str_out is the round-tripped, reformatted value for signed and checked
                        ' analog inputs, so the slider lands on the truncated value rather than on
                        ' the raw text.
                        associatedSlider.SetSlidingFreedomValueDouble(ValTollerante_BinEsaDecSeparatori(str_out))
                    End If
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns True when val_STR is acceptable for dtbctrl and fills val_DEC, val_HEX (always
    ''' "0x"-prefixed on success) and str_out. The branch is chosen by the first match, in this
    ''' order: a signed representation, codes 1280, 512, 768 and 1024, DtbELFVarType 3, then a
    ''' generic scaled fallback. Every failure returns False and shows a toast only if write_enable
    ''' is True. Dato_ING_Scaled is updated as a side effect on the signed path and on the analog
    ''' limit check.
    ''' </summary>
    Private Function ValidateAndConvertInput(ByVal dtbctrl As CtrlWinClass, ByVal val_STR As String, ByVal write_enable As Boolean, ByRef val_DEC As Decimal, ByRef val_HEX As String, ByRef str_out As String) As Boolean
        'Questa primitiva viene utilizzata non per scrivere ma solo per sapere se il valore in stringa+- e i limiti ecc ... sono ok

        Dim CustomScaleIsOutOfRange As Boolean
        Dim x_deciozzato As Decimal = 0

        ' str_out defaults to the raw text; only the signed path and the final analog check
        ' reformat it.
        str_out = val_STR 'questo output non viene utilizzato a questo livello, è utilizzat in versioni più evolute

        ' The range starts at the opposite extremes and is filled by MinMaxIngCalcolato, together
        ' with the binary minimum and maximum.
        Dim minXcout = Double.MaxValue
        Dim maxXcout = Double.MinValue

        Dim iScaler As ScaleConverter = dtbctrl.CustomScaling
        Dim SizeInByte As Integer = dtbctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)
        Dim bitIniz As Integer = 0
        Dim IsSigned As Boolean = EvneZa.IsSigned(dtbctrl.RepresentationAndControlType)
        Dim IsDoublePrecission As Boolean = EvneZa.IsFloat(dtbctrl.DtbELFVarType)
        Dim minINGcomp As ULong = 0
        Dim maxINGcomp As ULong = 0
        EvneZa.MinMaxIngCalcolato(iScaler, SizeInByte, bitIniz, IsSigned, IsDoublePrecission, minXcout, maxXcout, minINGcomp, maxINGcomp)

        ' mindel is one quantization step: the scaled range divided by 2^(bytes*8)-1. For example,
        ' a range of 0..255 on one byte gives 255/255 = 1. For DtbELFVarType 3 it is 0, so the
        ' "within one step" tolerances below can never match.
        Dim mindel As Double
        If dtbctrl.DtbELFVarType = 3 Then
            mindel = 0
        Else
            mindel = (maxXcout - minXcout) / (2 ^ (dtbctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) * 8) - 1)
        End If
        '___________________________________________________

        If EvneZa.IsSigned(dtbctrl.RepresentationAndControlType) Then
            '_________________________________________________________________________________--
            Dim val_trim As String = val_STR

            ' Parses the trimmed text into val_DEC before the limit check.
            STRING_TO_DECIMAL(val_DEC, val_trim)

            Select Case dtbctrl.tipo
                Case CtrlTypeEnum.CTRL_TIPO_MIS  'analogico\analogica

                    ' Applies only to CTRL_TIPO_MIS controls. A value outside the limits by less
                    ' than mindel is snapped to the limit. With limits 0..100 and mindel 0.4,
                    ' 100.3 becomes 100, while 100.5 is rejected with the out-of-range message
                    ' showing both limits.
                    If val_DEC < dtbctrl.DtbLimMinimum_ING_scaled Or val_DEC > dtbctrl.DtbLimMaximum_ING_scaled Then 'messaggio se fuori range
                        '***************************
                        'valuta la differenza fra val_dec e i due limiti, se è entro una tacca può essere considerato come vera (dovuto ad arrotondamento)
                        If val_DEC < dtbctrl.DtbLimMinimum_ING_scaled And Math.Abs(val_DEC - dtbctrl.DtbLimMinimum_ING_scaled) < mindel Then
                            val_DEC = dtbctrl.DtbLimMinimum_ING_scaled
                        ElseIf val_DEC > dtbctrl.DtbLimMaximum_ING_scaled And Math.Abs(val_DEC - dtbctrl.DtbLimMaximum_ING_scaled) < mindel Then
                            val_DEC = dtbctrl.DtbLimMaximum_ING_scaled
                        Else  '\fuori range
                            'Esce e segnala messaggio
                            If write_enable Then
                                Dim pbo As String() = New String() {NUM_to_STRINGA_formato(dtbctrl.DtbLimMinimum_ING_scaled, dtbctrl.DtbFormat),
                                                                    NUM_to_STRINGA_formato(dtbctrl.DtbLimMaximum_ING_scaled, dtbctrl.DtbFormat)}
                                AppUtilities.ShowToastNotification(MdiController.GetLocalizedText("MsgBox", "MSG" & Format(70, "#0"), pbo)) 'Valore Fuori Range
                            End If
                            Return False
                        End If
                    End If

            End Select
            'QUI il valore è già checkato e risulta entro i limiti (confronti gia fatti)


            Dim a_iScaler As ScaleConverter = dtbctrl.CustomScaling
            Dim a_val_Dec As Decimal = val_DEC
            Dim a_Size As Integer = dtbctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)
            ' The value is converted to binary and back with the same size, so that x_deciozzato
            ' holds what the variable can actually store. The OutofRange flag is not inspected
            ' here.
            Dim a_IsBigEndian As Boolean = True
            Dim OutofRange As Boolean = False
            Dim ValBin As BigInteger = a_iScaler.Ingtobin_X(a_val_Dec, a_Size, a_IsBigEndian, OutofRange)
            x_deciozzato = dtbctrl.CustomScaling.BintoingDecimal_X(ValBin, dtbctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), True)


            ' If the round trip changes the sign, including a change to or from zero, the hex is
            ' forced to 0x0 unless the round-trip difference is under one step. For example, -0.1
            ' that rounds to 0 with mindel 0.5 keeps the ValBin hex.
            If Math.Sign(x_deciozzato) = Math.Sign(val_DEC) Then
                val_HEX = "0x" & HEX_From_Dec(ValBin)
            Else
                val_HEX = "0x0"
                If Math.Abs(x_deciozzato - val_DEC) < mindel Then 'arrotondamento raccorciato a 0 e quindi contrario del segno
                    val_HEX = "0x" & HEX_From_Dec(ValBin)
                End If
            End If
            'dato_ING_scaled lo risetto (non è importante visto che esegue una ulteriore lettura interna cmq,quindi questa è solo cache)
            dtbctrl.Dato_ING_Scaled = x_deciozzato
            ' The displayed text uses CustomFormat, while the limit messages use DtbFormat.
            str_out = NUM_to_STRINGA_formato(x_deciozzato, dtbctrl.CustomFormat)


            '_________________________________________________________________________________--
        ElseIf dtbctrl.RepresentationAndControlType = 1280 Then  'ascii
            ' Codes 1280 and 512 share the same checks: the trimmed text must have at least 3
            ' characters, start with "0x" in any case, and contain only hex digits after it.
            ' "0x1A" passes, "1A" is too short, and "12A" lacks the prefix.
            Dim val_trim As String = Trim(val_STR)

            '++++++++++++++++++++++++++++++++++
            If Len(val_trim) < 3 Then
                If write_enable Then
                    Dim pbo As String() = New String() {val_STR}
                    AppUtilities.ShowToastNotification(MdiController.GetLocalizedText("MsgBox", "MSG" & Format(160, "#0"), pbo)) 'dato non valido
                End If
                Return False
                '******************
            End If
            'SE è una stringa *ESADECIMALE* allora ci devono essere il "0x iniziali

            If Len(val_trim) > 1 Then
                If UCase(Strings.Left(val_trim, 2)) <> "0X" Then
                    If write_enable Then  ' : dato non valido per non esadecimale",
                        Dim pbo As String() = New String() {val_STR}
                        AppUtilities.ShowToastNotification(MdiController.GetLocalizedText("MsgBox", "MSG" & Format(160, "#0"), pbo)) 'dato non valido
                    End If
                    Return False
                End If
            End If

            '*************************
            Dim str_1 As String

            str_1 = Strings.Right(val_trim, Len(val_trim) - 2)
            If Caratteri_proibiti(UCase(str_1), "0123456789ABCDEF") Then
                If write_enable Then
                    Dim pbo As String() = New String() {val_STR}
                    AppUtilities.ShowToastNotification(MdiController.GetLocalizedText("MsgBox", "MSG" & Format(160, "#0"), pbo)) 'dato non valido
                End If
                Return False
            End If

            ' For code 1280 the digits are kept exactly as typed.
            Dim str_0 = Strings.Right(val_trim, Len(val_trim) - 2)
            val_HEX = "0x" & str_0
            val_DEC = ValEsa(val_HEX)

            '_________________________________________________________________________________--
            '*****************************************
        ElseIf dtbctrl.RepresentationAndControlType = 512 Then 'hex
            'Controlla se è larga al max 4 Byte (cioè con almeno 2 cifre ma meno di 10 cifre!!!)
            '******************
            Dim val_trim As String = Trim(val_STR)
            '++++++++++++++++++++++++++++++++++
            If Len(val_trim) < 3 Then
                If write_enable Then
                    Dim pbo As String() = New String() {val_STR}
                    AppUtilities.ShowToastNotification(MdiController.GetLocalizedText("MsgBox", "MSG" & Format(160, "#0"), pbo)) 'dato non valido
                End If
                Return False
                '******************
            End If
            'SE è una stringa *ESADECIMALE* allora ci devono essere il "0x iniziali

            If Len(val_trim) > 1 Then
                If UCase(Strings.Left(val_trim, 2)) <> "0X" Then
                    If write_enable Then  ' : dato non valido per non esadecimale",
                        Dim pbo As String() = New String() {val_STR}
                        AppUtilities.ShowToastNotification(MdiController.GetLocalizedText("MsgBox", "MSG" & Format(160, "#0"), pbo)) 'dato non valido
                    End If
                    Return False
                End If
            End If

            '*************************
            Dim str_1 As String

            str_1 = Strings.Right(val_trim, Len(val_trim) - 2)
            If Caratteri_proibiti(UCase(str_1), "0123456789ABCDEF") Then
                If write_enable Then
                    Dim pbo As String() = New String() {val_STR}
                    AppUtilities.ShowToastNotification(MdiController.GetLocalizedText("MsgBox", "MSG" & Format(160, "#0"), pbo)) 'dato non valido
                End If
                Return False
            End If
            '_______________________________________________________________________________________________________________________________

            Dim str_0 As String
            str_0 = Strings.Right(val_trim, Len(val_trim) - 2)
            ' For code 512 the byte order of the digits is reversed when the device variable named
            ' by DbMisBasePuro_get on the first server node has LSBMSB set. The step is skipped
            ' when that name is empty.
            If dtbctrl.DbMisBasePuro_get <> "" Then
                If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(dtbctrl.DbMisBasePuro_get).LSBMSB = True Then
                    str_0 = ReverseHexBytes(str_0)
                End If
            End If

            val_HEX = "0x" & str_0
            val_DEC = ValEsa(val_HEX)

            '*****************************************

        ElseIf dtbctrl.RepresentationAndControlType = 768 Then
            ' Code 768: the text is passed through BIN_TO_ESA, and an empty result counts as
            ' invalid data. The same LSBMSB byte reversal follows.
            Dim str_0 As String = BIN_TO_ESA(val_STR)
            If str_0 = "" Then
                If write_enable Then   'dato non valido
                    Dim pbo As String() = New String() {val_STR}
                    AppUtilities.ShowToastNotification(MdiController.GetLocalizedText("MsgBox", "MSG" & Format(160, "#0"), pbo)) 'dato non valido
                End If
                Return False
            End If

            If dtbctrl.DbMisBasePuro_get <> "" Then
                If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(dtbctrl.DbMisBasePuro_get).LSBMSB Then
                    str_0 = ReverseHexBytes(str_0)
                End If
            End If

            val_HEX = "0x" & str_0
            val_DEC = ValEsa(val_HEX)

        ElseIf dtbctrl.RepresentationAndControlType = 1024 Then
            'stringa: non fa il controllo dei caratteri tanto la stringa va bene così com'è
            Dim val_trim As String = val_STR

            ' Code 1024: the text is encoded as UTF-8, written as two hex digits per byte and
            ' right-padded with '0' to the variable's size. "AB" in a 4-byte variable gives 4142,
            ' then 41420000. Text longer than the size is rejected by the length check below.
            ' val_DEC is not set in this branch.
            Dim body As Byte() = Encoding.UTF8.GetBytes(val_trim)
            Dim Myhex_val As String = BitConverter.ToString(body).Replace("-", "")
            Dim dimValue As Integer = dtbctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) * 2
            If Len(Myhex_val) < dimValue Then
                Myhex_val = Myhex_val.PadRight(dimValue, "0"c)
            End If

            If dtbctrl.DbMisBasePuro_get <> "" Then
                If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(dtbctrl.DbMisBasePuro_get).LSBMSB = True Then
                    'se il primo devicevar definito nell'array che contine la variabie è MSBLSB (little Format)
                    Myhex_val = ReverseHexBytes(Myhex_val)
                End If
            End If

            val_HEX = "0x" & Myhex_val

        ElseIf dtbctrl.DtbELFVarType = 3 Then
            '******************
            Dim val_trim As String = Trim(val_STR)
            STRING_TO_DECIMAL(val_DEC, val_trim)
            ' DtbELFVarType 3: ConvertValueToHex raises CustomScaleIsOutOfRange, which is reported
            ' as invalid data rather than as out of range.
            val_HEX = "0x" & ConvertValueToHex(dtbctrl, val_DEC, CustomScaleIsOutOfRange)
            If CustomScaleIsOutOfRange Then
                'Esce e segnala messaggio
                If write_enable Then
                    Dim pbo As String() = New String() {val_STR}
                    AppUtilities.ShowToastNotification(MdiController.GetLocalizedText("MsgBox", "MSG" & Format(160, "#0"), pbo)) 'dato non valido
                End If
                Return False
            End If

        Else
            '***** caso un po' strano: display e il control tipi variabile non è definito!!!!!!

            '******************
            Dim val_trim As String = Trim(val_STR)
            ' Fallback: the value goes through the scaler with the big-endian flag False. An empty
            ' hex result means the conversion failed.
            STRING_TO_DECIMAL(val_DEC, val_trim)

            'non può applicare il segno perchè potrei DOVER applicare uno scaling che include un offset
            ' quindi mi limito a riconvertire in binario DEC (val_dec) a partire da un decimale che potrebbe essere + o - per poi trasformarlo in hex

            Dim new_iScaler As ScaleConverter = dtbctrl.CustomScaling
            Dim new_val_Dec As Decimal = val_DEC
            Dim new_Size As Integer = dtbctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)
            Dim new_IsBigEndian As Boolean = False
            Dim OutofRange As Boolean = False
            Dim ValBin As BigInteger = new_iScaler.Ingtobin_X(new_val_Dec, new_Size, new_IsBigEndian, OutofRange)
            Dim new_HEX = HEX_From_Dec(ValBin)

            If new_HEX = "" Then
                If write_enable Then
                    Dim pbo As String() = New String() {val_STR}
                    AppUtilities.ShowToastNotification(MdiController.GetLocalizedText("MsgBox", "MSG" & Format(160, "#0"), pbo)) 'dato non valido
                End If
                Return False
            End If

            val_HEX = "0x" & new_HEX
        End If

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        If Len(val_HEX) > dtbctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) * 2 + 2 Then
            If write_enable Then
                Dim pbo As String() = New String() {val_STR}
                AppUtilities.ShowToastNotification(MdiController.GetLocalizedText("MsgBox", "MSG" & Format(160, "#0"), pbo)) 'dato non valido
            End If
            Return False
        End If

        ' Second limit check for analog controls. It runs only when both representation codes are
        ' signed or 0.
        Select Case dtbctrl.tipo
            Case CtrlTypeEnum.CTRL_TIPO_MIS  'analogico\analogica
                If dtbctrl.DtbELFVarType = 3 Then
                    If (EvneZa.IsSigned(dtbctrl.DtbRepresentationAndControlType) Or dtbctrl.DtbRepresentationAndControlType = 0) And
                        (EvneZa.IsSigned(dtbctrl.RepresentationAndControlType) Or dtbctrl.RepresentationAndControlType = 0) Then
                        Dim x_dduble As Double = 0.0
                        Try
                            ' A parse exception is swallowed and leaves x_dduble at 0.0, which is
                            ' then checked against the limits like any other value. This check has
                            ' no one-step tolerance.
                            x_dduble = ValTollerante_BinEsaDecSeparatori(val_STR)
                        Catch ex As Exception
                        End Try

                        If x_dduble < dtbctrl.DtbLimMinimum_ING_scaled Or x_dduble > dtbctrl.DtbLimMaximum_ING_scaled Then
                            'Esce e segnala messaggio
                            If write_enable Then
                                Dim pbo As String() = New String() {NUM_to_STRINGA_formato(dtbctrl.DtbLimMinimum_ING_scaled, dtbctrl.DtbFormat),
                                                                    NUM_to_STRINGA_formato(dtbctrl.DtbLimMaximum_ING_scaled, dtbctrl.DtbFormat)}
                                AppUtilities.ShowToastNotification(MdiController.GetLocalizedText("MsgBox", "MSG" & Format(70, "#0"), pbo)) 'Valore Fuori Range
                            End If
                            Return False
                        End If
                        dtbctrl.Dato_ING_Scaled = x_dduble
                        str_out = NUM_to_STRINGA_formato(dtbctrl.Dato_ING_Scaled, dtbctrl.CustomFormat)
                    End If
                Else
                    If (EvneZa.IsSigned(dtbctrl.DtbRepresentationAndControlType) Or dtbctrl.DtbRepresentationAndControlType = 0) And
                        (EvneZa.IsSigned(dtbctrl.RepresentationAndControlType) Or dtbctrl.RepresentationAndControlType = 0) Then
                        ' The hex is decoded back to a scaled value, with signedness taken from
                        ' DtbRepresentationAndControlType. Values within one step of a limit are
                        ' accepted as they are, without snapping, and then cached in
                        ' Dato_ING_Scaled.
                        Dim x_biginteger As BigInteger = CType(ValEsa(val_HEX), BigInteger)
                        x_deciozzato = dtbctrl.CustomScaling.BintoingDecimal_X(x_biginteger, dtbctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), EvneZa.IsSigned(dtbctrl.DtbRepresentationAndControlType))
                        If x_deciozzato < dtbctrl.DtbLimMinimum_ING_scaled Or x_deciozzato > dtbctrl.DtbLimMaximum_ING_scaled Then

                            '***************************
                            If x_deciozzato < dtbctrl.DtbLimMinimum_ING_scaled And Math.Abs(x_deciozzato - dtbctrl.DtbLimMinimum_ING_scaled) < mindel Then
                            ElseIf x_deciozzato > dtbctrl.DtbLimMaximum_ING_scaled And Math.Abs(x_deciozzato - dtbctrl.DtbLimMaximum_ING_scaled) < mindel Then

                            Else
                                'Esce e segnala messaggio
                                If write_enable Then
                                    Dim pbo As String() = New String() {NUM_to_STRINGA_formato(dtbctrl.DtbLimMinimum_ING_scaled, dtbctrl.DtbFormat),
                                                                        NUM_to_STRINGA_formato(dtbctrl.DtbLimMaximum_ING_scaled, dtbctrl.DtbFormat)}
                                    AppUtilities.ShowToastNotification(MdiController.GetLocalizedText("MsgBox", "MSG" & Format(70, "#0"), pbo)) 'Valore Fuori Range
                                End If
                                Return False
                            End If
                        End If

                        '++++++++++++++ salva il dec scaled deciozzato 
                        dtbctrl.Dato_ING_Scaled = x_deciozzato
                        str_out = NUM_to_STRINGA_formato(x_deciozzato, dtbctrl.CustomFormat)
                    End If
                End If
        End Select

        ' All branch checks, the size check and the analog limit checks have passed.
        Return True

    End Function


    ''' <summary>
    ''' Appends a write request unless the last queued request has the same text. The comparison
    ''' looks only at the text, so the same text queued next for a different control is also
    ''' dropped. If the writer timer is running, the timer drains the queue later; otherwise
    ''' WritePendingCalibration is called repeatedly here until it returns False.
    ''' </summary>
    Private Sub QueueWrite(ByVal dtbctrl As CtrlWinClass, valueToWrite As String)
        If _pendingWrites.Count > 0 Then
            If _pendingWrites.Item(_pendingWrites.Count - 1).GetContentToWrite = valueToWrite Then
                Exit Sub
            End If
        End If

        Dim wbuff As BookWritingClass = New BookWritingClass(dtbctrl, valueToWrite)
        _pendingWrites.Add(wbuff)

        If _valueWriterTimer.Enabled = True Then
            ' in automatico va avanti dopo un po'
        Else
            Do : Loop Until WritePendingCalibration() = False 'non ha uno stop update vuole l'update immediato
        End If

    End Sub


#End Region

End Class

End Namespace
