' Keeps a linear gauge slider with plus and minus buttons in step with one calibration variable,
' found by its key. SetSlidingFreedomMinMaxDouble must run first: it reads the variable's
' engineering limits, converts them through the first server node's comm object into the slider's
' signed whole-number units, and sets the scale and the drag step limit.
' SetSlidingFreedomValueDouble and GetSlidingFreedomValueDouble then move values between
' engineering units and pointer 0 in the same way. Keys, wheel, buttons and drags move pointer 0,
' copy it into pointer 1 and raise SD_MySlider_ValueChanged, while CrrPermessoChangeSliderInCoda
' tells the drag limiter whether a change comes from code or from the user.
Option Strict On

Imports GallaNor
Imports LandaVik
Imports ControlConfiguration
Imports App.Devices
Imports AppState

Namespace MelriZa
Public Class Controllo_SliderDouble2
    Public Event SD_MySlider_ValueChanged(sender As System.Object)
    Public Event SD_MySlider_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs)
    Public Event SD_MySlider_GotFocus(sender As System.Object, e As System.EventArgs)

    Dim CtrlWinClassNumber As Integer
    Dim crry_CtrlWinKey As String
    ''' <summary>
    ''' Byte width of the variable as sent to the device, cached by SetSlidingFreedomMinMaxDouble;
    ''' the signed conversions and the full-range fallback depend on it.
    ''' </summary>
    Dim crry_NoByteFiltratoPerVarPotenziometro As Integer
    ''' <summary>
    ''' Last engineering value pushed in by SetSlidingFreedomValueDouble, not the live pointer
    ''' position.
    ''' </summary>
    Dim CurrentValue As Double 'lo uso per mandare i comandi
    ''' <summary>
    ''' MinimumValue and MaximumValue hold limits in engineering units; the scale itself works in
    ''' converted signed units.
    ''' </summary>
    Dim MaximumValue As Double
    Dim MinimumValue As Double
    ''' <summary>
    ''' Largest drag jump, as a percent of the scale span, that MyPointerChanging lets through; 0
    ''' until the limits are set.
    ''' </summary>
    Dim _FreedomShift As Integer
    ''' <summary>
    ''' True only outside code-driven pointer writes, so MyPointerChanging limits user drags but
    ''' never programmatic moves; it starts False, so drags are unlimited until
    ''' SetSlidingFreedomValueDouble has run once.
    ''' </summary>
    Dim CrrPermessoChangeSliderInCoda As Boolean = False

    Public Sub New(ByVal IN_ctrlWinKey As String)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        crry_CtrlWinKey = IN_ctrlWinKey
        AddHandler ButtonPlus.Click, AddressOf ButtonPlus_Click
        AddHandler ButtonPlus.KeyPress, AddressOf MySlider_KeyPress
        AddHandler ButtonMinus.Click, AddressOf ButtonMinus_Click
        AddHandler ButtonMinus.KeyPress, AddressOf MySlider_KeyPress
    End Sub

    Public ReadOnly Property ControlKey() As String
        Get
            Return crry_CtrlWinKey
        End Get
    End Property

    ''' <summary>
    ''' Stores only the window index; the control key is fixed by the constructor.
    ''' </summary>
    Public Sub SetWindowIndexAndControlKey(ByVal IN_windowIndex As Integer)
        CtrlWinClassNumber = IN_windowIndex
    End Sub

    Public Function SetSlidingFreedomMinMaxDouble() As Boolean
        Dim CtrlWinClass As VallaLin.CtrlWinClass
        Dim AnomalieRiscontrate As Boolean
        Dim DoppiaParola As ULong, TripliDoppiaParolaAlto As ULong
        Dim MinimumValue_Bin As ULong
        Dim MinimumValue_Segnato As Double
        Dim MaximumValue_Bin As ULong
        Dim MaximumValue_Segnato As Double
        AnomalieRiscontrate = False
        CtrlWinClass = CalibrationWindowLoader.FindCtrlByKey(crry_CtrlWinKey, AnomalieRiscontrate)
        ' The lookup result is used only when the flag comes back True; otherwise the method
        ' returns False and leaves the scale as it was.
        If AnomalieRiscontrate Then
            Me.MinimumValue = CtrlWinClass.Custom_TEXTCONTROL_LimMinimum_ING_scaled
            Me.MaximumValue = CtrlWinClass.Custom_TEXTCONTROL_LimMaximum_ING_scaled
            '10 settembre 2010: correzione bug
            '   la scala del potenziometro è cambiata al cambio della granulosità del potenziometro e veniva bloccato entro una
            '   frazione della nuova scala.
            '   si deve procedere con il calcolo dei minimi e dei massimi in coordinate ingegneristiche
            '   che restano uguali al possibile cambiamento dell'elf oriented
            '   E' poi il driver a rimuovere dagli invii il carattere o i caratteri eccedenti e non consentiti!
            If MinimumValue < CtrlWinClass.DtbLimMinimum_ING_scaled Then MinimumValue = CtrlWinClass.DtbLimMinimum_ING_scaled
            ' Custom limits are narrowed to the database limits, never widened.
            If MaximumValue > CtrlWinClass.DtbLimMaximum_ING_scaled Then MaximumValue = CtrlWinClass.DtbLimMaximum_ING_scaled
            ' The byte count is taken from the first server node for this variable's ElfOriented
            ' setting and cached for the rest of the method.
            crry_NoByteFiltratoPerVarPotenziometro = MdiController.ServerNodes(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(CtrlWinClass, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(CtrlWinClass.DbMisBasePuro_get).ElfOriented)

            ' With no limits at all, the full raw range of the byte width is used; for 2 bytes
            ' signed the raw patterns are 32768 and 32767, for 2 bytes unsigned 0 and 65535.
            If (MinimumValue = 0 And MaximumValue = 0) Then
                DoppiaParola = 0
                TripliDoppiaParolaAlto = 0
                Try
                    If IsSigned(CtrlWinClass.RepresentationAndControlType) Then
                        DoppiaParola = CULng(Math.Pow(256, crry_NoByteFiltratoPerVarPotenziometro) / 2)
                        TripliDoppiaParolaAlto = CULng(Math.Pow(256, crry_NoByteFiltratoPerVarPotenziometro) / 2 - 1)
                    Else
                        DoppiaParola = 0
                        TripliDoppiaParolaAlto = CULng(Math.Pow(256, crry_NoByteFiltratoPerVarPotenziometro) - 1)
                    End If
                Catch ex As Exception
                    ' If the power is too large for ULong, both raw values stay 0 and the limits
                    ' come out as the conversion of 0.
                    SuperDebugPrint(ex.Message)
                End Try
                ' The raw bounds are converted back to engineering units so the steps below treat
                ' them like the custom limits.
                MinimumValue = MdiController.ServerNodes(0).ECTCommObj.Bintoing_X(DoppiaParola, CtrlWinClass)
                MaximumValue = MdiController.ServerNodes(0).ECTCommObj.Bintoing_X(TripliDoppiaParolaAlto, CtrlWinClass)
            End If

            ' Each limit goes engineering to raw binary to signed value, the same path
            ' SetSlidingFreedomValueDouble uses for the pointer, so scale and pointer share one
            ' unit.
            MinimumValue_Bin = MdiController.ServerNodes(0).ECTCommObj.Ingtobin_X(MinimumValue, CtrlWinClass, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(CtrlWinClass.DbMisBasePuro_get).ElfOriented)
            MinimumValue_Segnato = Segnato(MinimumValue_Bin, crry_NoByteFiltratoPerVarPotenziometro, IsSigned(CtrlWinClass.RepresentationAndControlType))

            MaximumValue_Bin = MdiController.ServerNodes(0).ECTCommObj.Ingtobin_X(MaximumValue, CtrlWinClass, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(CtrlWinClass.DbMisBasePuro_get).ElfOriented)
            MaximumValue_Segnato = Segnato(MaximumValue_Bin, crry_NoByteFiltratoPerVarPotenziometro, IsSigned(CtrlWinClass.RepresentationAndControlType))

            ' The check runs before any CInt below, so out-of-range limits return False without
            ' touching the scale.
            If (MaximumValue_Segnato > 2147483462) Or (MinimumValue_Segnato < (-2147483647 - 1)) Then
                'windows non gestisce i numeri ad una sola precisione oltre già per conto suo il 2147483462, doveva essere 22147483647 però sbaglia credo che sia 33 a perdere
                'occorre lavorare con i double.
                Return False
            End If

            ' Each scale setter has its own guard; a failure on MaxValue or on the tick interval
            ' returns False after MinValue has already changed.
            Try
                Me.MySlider.LinearScales(0).MinValue = CInt(MinimumValue_Segnato)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                Return False
            End Try

            Try
                Me.MySlider.LinearScales(0).MaxValue = CInt(MaximumValue_Segnato)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                Return False
            End Try

            Try
                ' Major ticks at half the span, so min -100 and max 100 give ticks every 100: both
                ' ends and the middle.
                Me.MySlider.LinearScales(0).MajorTickMarks.Interval = (MaximumValue_Segnato - MinimumValue_Segnato) / 2
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                Return False
            End Try

            ' The default step percent comes from the shared display state and is replaced by the
            ' variable's own percentage only when custom slider management is on.
            _FreedomShift = DisplayState.ScrollOffset

            If CtrlWinClass.CustomSliderManagement Then
                _FreedomShift = CtrlWinClass.SliderMaximumPercentageChange
            End If
        Else
            Return False
        End If
        Return True
    End Function

    Public Sub SetSlidingFreedomValueDouble(ByVal in_value As Double)
        Dim AnomalieRiscontrate As Boolean
        Dim NewValue_Bin As ULong
        Dim NewValue_Segnato As Double
        Dim CtrlWinClass As VallaLin.CtrlWinClass

        AnomalieRiscontrate = False
        CtrlWinClass = CalibrationWindowLoader.FindCtrlByKey(crry_CtrlWinKey, AnomalieRiscontrate)
        If AnomalieRiscontrate Then
            CurrentValue = in_value
            NewValue_Bin = MdiController.ServerNodes(0).ECTCommObj.Ingtobin_X(CurrentValue, CtrlWinClass, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(CtrlWinClass.DbMisBasePuro_get).ElfOriented)
            ' The byte count is fetched again here instead of reusing the cached field, so this
            ' method also works before SetSlidingFreedomMinMaxDouble.
            NewValue_Segnato = Segnato(NewValue_Bin, MdiController.ServerNodes(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(CtrlWinClass, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(CtrlWinClass.DbMisBasePuro_get).ElfOriented), IsSigned(CtrlWinClass.RepresentationAndControlType))
            ' Cleared so MyPointerChanging lets the jump to the new value through, however far it
            ' is.
            CrrPermessoChangeSliderInCoda = False
            Try
                Me.MySlider.LinearScales.Item(0).Pointers.Item(0).Value = CInt(NewValue_Segnato)
                ' Pointer 1 shadows pointer 0 after every change.
                Me.MySlider.LinearScales.Item(0).Pointers.Item(1).Value = Me.MySlider.LinearScales.Item(0).Pointers.Item(0).Value
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
            ' Re-enabled even if the pointer write failed.
            CrrPermessoChangeSliderInCoda = True
        End If

    End Sub

    Public Function GetSlidingFreedomValueDouble() As Double
        Dim AnomalieRiscontrate As Boolean
        Dim ResortedValue_Segnato As Double
        Dim ResortedValue_Bin As ULong
        Dim NewValue As Double
        Dim CtrlWinClass As VallaLin.CtrlWinClass

        AnomalieRiscontrate = False
        CtrlWinClass = CalibrationWindowLoader.FindCtrlByKey(crry_CtrlWinKey, AnomalieRiscontrate)
        If AnomalieRiscontrate Then
            ResortedValue_Segnato = Me.MySlider.LinearScales.Item(0).Pointers.Item(0).Value
            ' Reverses the path of SetSlidingFreedomValueDouble: the signed pointer value is
            ' turned back into its raw pattern, then into engineering units.
            ResortedValue_Bin = MdiController.ServerNodes(0).ECTCommObj.ForcePositive(ResortedValue_Segnato, CtrlWinClass)
            NewValue = MdiController.ServerNodes(0).ECTCommObj.Bintoing_X(ResortedValue_Bin, CtrlWinClass)
            Return NewValue
        End If
        ' Returns 0 when the key lookup flag is False, which callers can't tell apart from a real
        ' zero.
        Return 0
    End Function

    ''' <summary>
    ''' Returns pointer 0 in slider units with no conversion, despite the Double return type.
    ''' </summary>
    Public Function GetSlidingFreedomValueBin() As Double
        Dim ResortedValue_Segnato As Double
        ResortedValue_Segnato = Me.MySlider.LinearScales.Item(0).Pointers.Item(0).Value
        Return ResortedValue_Segnato
    End Function

    Private Sub MySlider_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MySlider.Click
        RaiseEvent SD_MySlider_GotFocus(Me.MySlider, e)
    End Sub

    Private Sub MySlider_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MySlider.Enter
        RaiseEvent SD_MySlider_GotFocus(Me.MySlider, e)
    End Sub

    Private Sub MySlider_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MySlider.KeyDown
        Select Case e.KeyCode
            Case Keys.Add, Keys.Oemplus
                ' Shift is read from the keyboard state, not from the key event, to pick the
                ' larger step.
                Incrementa(My.Computer.Keyboard.ShiftKeyDown)
            Case Keys.Subtract, Keys.OemMinus
                Decrementa(My.Computer.Keyboard.ShiftKeyDown)
        End Select
    End Sub 'KeyDown

    Public Sub Incrementa(shift As Boolean)
        Dim newValue As Double
        Dim FreedomShift As Integer
        FreedomShift = 1
        If shift Then
            ' With Shift the step is 1% of the span, at least 1: span 2000 gives 20, span 50 gives
            ' CInt(0.5) = 0, raised to 1.
            FreedomShift = CInt((Me.MySlider.LinearScales.Item(0).MaxValue - Me.MySlider.LinearScales.Item(0).MinValue) / 100)
            If FreedomShift < 1 Then
                FreedomShift = 1
            End If
        End If
        newValue = Me.MySlider.LinearScales.Item(0).Pointers.Item(0).Value + FreedomShift
        ' A step that would pass the maximum is dropped rather than clamped: value 995, max 1000,
        ' step 20 gives 1015, so the pointer stays put.
        If newValue <= Me.MySlider.LinearScales.Item(0).MaxValue Then
            ' The flag is cleared so the drag limiter does not cancel a Shift step larger than its
            ' allowed jump.
            Me.CrrPermessoChangeSliderInCoda = False
            Me.MySlider.LinearScales.Item(0).Pointers.Item(0).Value = newValue
            Me.MySlider.LinearScales.Item(0).Pointers.Item(1).Value = newValue
            Me.MySlider.LinearScales.Item(0).Pointers.Item(0).Value = newValue
            RaiseEvent SD_MySlider_ValueChanged(Me.MySlider)
            Me.CrrPermessoChangeSliderInCoda = True
        End If
    End Sub 'Incrementa()

    Public Sub Decrementa(shift As Boolean)
        Dim newValue As Double
        Dim FreedomShift As Integer
        FreedomShift = 1
        If shift Then
            ' Same 1% step rule as Incrementa.
            FreedomShift = CInt((Me.MySlider.LinearScales.Item(0).MaxValue - Me.MySlider.LinearScales.Item(0).MinValue) / 100)
            If FreedomShift < 1 Then
                FreedomShift = 1
            End If
        End If
        newValue = Me.MySlider.LinearScales.Item(0).Pointers.Item(0).Value - FreedomShift
        ' A step that would go below the minimum is dropped rather than clamped.
        If newValue >= Me.MySlider.LinearScales.Item(0).MinValue Then
            Me.CrrPermessoChangeSliderInCoda = False
            Me.MySlider.LinearScales.Item(0).Pointers.Item(0).Value = newValue
            Me.MySlider.LinearScales.Item(0).Pointers.Item(1).Value = newValue
            Me.MySlider.LinearScales.Item(0).Pointers.Item(0).Value = newValue
            RaiseEvent SD_MySlider_ValueChanged(Me.MySlider)
            Me.CrrPermessoChangeSliderInCoda = True
        End If
    End Sub ' Decrementa()

    Private Sub MySlider_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles MySlider.KeyPress
    End Sub

    Private Sub MySlider_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles MySlider.MouseDown
        Dim SuperKeyPressEventArgs As KeyPressEventArgs
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            ' A middle click reaches listeners as a KeyPress event carrying ChrUNICODE(13).
            SuperKeyPressEventArgs = New KeyPressEventArgs(ChrUNICODE(13))  'carattere di On Emulated punta con capo a sinistra
            RaiseEvent SD_MySlider_KeyPress(Me.MySlider, SuperKeyPressEventArgs)
        End If
    End Sub 'MouseDown

    ''' <summary>
    ''' Also wired to ButtonMinus, so the wheel over that button moves the slider too; wheel up
    ''' increments and wheel down decrements.
    ''' </summary>
    Private Sub MySlider_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles MySlider.MouseWheel, ButtonMinus.MouseWheel
        If e.Delta > 0 Then
            Incrementa(My.Computer.Keyboard.ShiftKeyDown)
        ElseIf e.Delta < 0 Then
            Decrementa(My.Computer.Keyboard.ShiftKeyDown)
        End If
    End Sub

    ''' <summary>
    ''' Fires after any pointer change, including drags, and keeps pointer 1 equal to pointer 0.
    ''' </summary>
    Private Sub MyPointerChanged(sender As Object, e As DevComponents.Instrumentation.PointerChangedEventArgs) Handles MySlider.PointerChanged
        Me.MySlider.LinearScales.Item(0).Pointers.Item(1).Value = Me.MySlider.LinearScales.Item(0).Pointers.Item(0).Value
        RaiseEvent SD_MySlider_ValueChanged(Me.MySlider)
    End Sub

    Private Sub MyPointerChanging(sender As Object, e As DevComponents.Instrumentation.PointerChangingEventArgs) Handles MySlider.PointerChanging
        Dim tempo As Double
        Dim _shift As Integer
        If CrrPermessoChangeSliderInCoda = True Then
            ' The allowed jump is span × _FreedomShift / 100: span 1000 with 5% gives tempo 20 and
            ' _shift 50. With _FreedomShift 0 the Double division gives Infinity, the span over it
            ' gives 0, and the floor below makes the limit 1.
            tempo = 100 / _FreedomShift
            _shift = CInt((Me.MySlider.LinearScales.Item(0).MaxValue - Me.MySlider.LinearScales.Item(0).MinValue) / tempo)
            If _shift < 1 Then
                _shift = 1
            End If
            ' A drag that moves pointer 0 further than the allowed jump in one change is
            ' cancelled, so the value must be walked across in smaller moves.
            If Math.Abs(e.NewValue - Me.MySlider.LinearScales.Item(0).Pointers.Item(0).Value) > _shift Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub ButtonPlus_Click(sender As System.Object, e As System.EventArgs)
        Incrementa(My.Computer.Keyboard.ShiftKeyDown)
    End Sub

    Private Sub ButtonMinus_Click(sender As System.Object, e As System.EventArgs)
        Decrementa(My.Computer.Keyboard.ShiftKeyDown)
    End Sub

    Private Sub Controllo_SliderDouble2_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Dim NewSize As SizeF
        ' The scale width is a fraction of the slider width minus 44 pixels, so a 440-pixel slider
        ' gets 0.9; height is kept as it was.
        NewSize = New Drawing.SizeF(CSng((Me.MySlider.Width - 44) / Me.MySlider.Width), Me.MySlider.LinearScales(0).Size.Height)
        Me.MySlider.LinearScales(0).Size = NewSize
    End Sub
End Class
End Namespace
