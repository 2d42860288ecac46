' Changes the on-screen look and state of display controls. Each method receives a CtrlWinClass
' and finds its control through c.MyKeyInCollection, either from ControlsByKey or from a Get*
' lookup. It then casts the result to the type the method expects, so the key must map to a
' control of that type. Command images and LEDs store their current state (comando_image_index,
' c.LedCondition) so that an image is replaced only on a real change. Potentiometer values are
' clamped against GetMinLimit and GetMaxLimit before they are written to the cursor pointers.
Imports IxneLor.FormAndControlModule
Imports ECTCommLibrary.ECTComm
Imports MelriZa
Imports GallaNor.CommonModuleAC
Imports GallaNor.EvneZa
Imports GallaNor.MathModule
Imports Access
Imports App.Devices
Imports AppState
Imports ControlTypes
Imports Dialogs

Namespace App.Calibration
Partial Friend Class DisplayWindow

    ''' <summary>
    ''' Does nothing when the command is disabled. stato1 picks the pressed/on image, stato0 the
    ''' normal/off image, and any other state the disabled/unknown image. Comandi_image_type 0 or 1
    ''' selects the resource family, and every image is passed through ChangeHue with c.CommandHue.
    ''' </summary>
    Public Sub UpdateCommandImage(ByVal c As VallaLin.CtrlWinClass, ByVal stato As BitOperation)
        Dim d As Boolean
        Dim kk As Controllo_tipo_misura
        Dim myCommand As Controllo_Command
        If c.CommandEnabled Then
            kk = GetMeasureControl(c.MyKeyInCollection, d)
            myCommand = GetOrCreateCommand(kk, c)
            ' The image type is refreshed on every call, but by itself it does not trigger a
            ' redraw. A new CommandImage_Type appears only when stato changes or the command has
            ' no image yet.
            kk.Comandi_image_type = c.CommandImage_Type
            Dim hue As Single = c.CommandHue
            ' Repeating the cached state is a no-op, so callers can poll this method freely.
            ' Example: two calls with stato0 reload the image only on the first call, unless it
            ' was cleared in between.
            If kk.comando_image_index <> stato Or myCommand.Image Is Nothing Then
                If stato = BitOperation.stato1 Then
                    Select Case kk.Comandi_image_type
                        Case 0
                            myCommand.Image = ChangeHue(hue, My.Resources.pressedQ) 'gambiarra
                        Case 1
                            myCommand.Image = ChangeHue(hue, My.Resources.qon)
                    End Select
                ElseIf stato = BitOperation.stato0 Then
                    Select Case kk.Comandi_image_type
                        Case 0
                            myCommand.Image = ChangeHue(hue, My.Resources.normalQG)  'gambiarra
                        Case 1
                            myCommand.Image = ChangeHue(hue, My.Resources.qoff)
                    End Select
                Else
                    Select Case kk.Comandi_image_type
                        Case 0
                            myCommand.Image = ChangeHue(hue, My.Resources.disabledQ)  'gambiarra
                        Case 1
                            myCommand.Image = ChangeHue(hue, My.Resources.qunknown)
                    End Select
                End If
                ' Cached even when Comandi_image_type is neither 0 nor 1 and no image was set.
                ' Later calls with the same state will then skip.
                kk.comando_image_index = stato
            End If
        End If
    End Sub

    ''' <summary>
    ''' cc selects the high (_H) or low (_L) image in the LED's colour. c.LedCondition records what
    ''' is shown, so the image is swapped only on a transition. force redraws anyway, which lets a
    ''' colour change show up even when the state is unchanged.
    ''' </summary>
    Public Sub SetLedState(ByVal c As VallaLin.CtrlWinClass, ByVal cc As Boolean, ByVal force As Boolean)
        Dim d As Boolean
        Dim kk As Controllo_tipo_led
        If cc Then
            If c.LedCondition = False Or force Then
                kk = GetLedc(c.MyKeyInCollection, d)
                ' coloreled_interno values 0 to 5 map to green, red, orange, yellow, blue and
                ' magenta. Any other value leaves the image alone, yet LedCondition is still
                ' updated below.
                Select Case kk.coloreled_interno
                    Case 0
                        kk.MyLed.Image = My.Resources.green_led_H
                    Case 1
                        kk.MyLed.Image = My.Resources.red_led_H
                    Case 2
                        kk.MyLed.Image = My.Resources.orange_led_H
                    Case 3
                        kk.MyLed.Image = My.Resources.yellow_led_H
                    Case 4
                        kk.MyLed.Image = My.Resources.blue_led_H
                    Case 5
                        kk.MyLed.Image = My.Resources.magenta_led_H
                End Select
                c.LedCondition = True
            End If
        Else
            If c.LedCondition = True Or force Then
                Dim kk1 As Controllo_tipo_led = GetLedc(c.MyKeyInCollection, d)
                Select Case kk1.coloreled_interno
                    Case 0
                        kk1.MyLed.Image = My.Resources.green_led_L
                    Case 1
                        kk1.MyLed.Image = My.Resources.red_led_L
                    Case 2
                        kk1.MyLed.Image = My.Resources.orange_led_L
                    Case 3
                        kk1.MyLed.Image = My.Resources.yellow_led_L
                    Case 4
                        kk1.MyLed.Image = My.Resources.blue_led_L
                    Case 5
                        kk1.MyLed.Image = My.Resources.magenta_led_L
                End Select
                c.LedCondition = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' Acts the same as SetLedState(c, True, False): the high image is loaded only if the LED is
    ''' currently recorded as off.
    ''' </summary>
    Public Sub TurnLedOn(ByVal c As VallaLin.CtrlWinClass)
        Dim d As Boolean
        Dim kk As Controllo_tipo_led
        If c.LedCondition = False Then
            kk = GetLedc(c.MyKeyInCollection, d)
            Select Case kk.coloreled_interno
                Case 0
                    kk.MyLed.Image = My.Resources.green_led_H
                Case 1
                    kk.MyLed.Image = My.Resources.red_led_H
                Case 2
                    kk.MyLed.Image = My.Resources.orange_led_H
                Case 3
                    kk.MyLed.Image = My.Resources.yellow_led_H
                Case 4
                    kk.MyLed.Image = My.Resources.blue_led_H
                Case 5
                    kk.MyLed.Image = My.Resources.magenta_led_H
            End Select
            c.LedCondition = True
        End If
    End Sub

    ''' <summary>
    ''' Acts the same as SetLedState(c, False, False): the low image is loaded only if the LED is
    ''' currently recorded as on.
    ''' </summary>
    Public Sub TurnLedOff(ByVal c As VallaLin.CtrlWinClass)
        Dim d As Boolean
        Dim kk As Controllo_tipo_led
        If c.LedCondition = True Then
            kk = GetLedc(c.MyKeyInCollection, d)
            Select Case kk.coloreled_interno
                Case 0
                    kk.MyLed.Image = My.Resources.green_led_L
                Case 1
                    kk.MyLed.Image = My.Resources.red_led_L
                Case 2
                    kk.MyLed.Image = My.Resources.orange_led_L
                Case 3
                    kk.MyLed.Image = My.Resources.yellow_led_L
                Case 4
                    kk.MyLed.Image = My.Resources.blue_led_L
                Case 5
                    kk.MyLed.Image = My.Resources.magenta_led_L
            End Select
            c.LedCondition = False
        End If
    End Sub

    ''' <summary>
    ''' Works only when the colour actually changes. It then forces the low image in the new colour,
    ''' so the LED always ends up off. Example: a green LED that is on, given colour 1, shows
    ''' red_led_L and LedCondition becomes False.
    ''' </summary>
    Public Sub SetLedColor(ByVal c As VallaLin.CtrlWinClass, ByVal colore As Int16)
        Dim d As Boolean
        With GetLedc(c.MyKeyInCollection, d)
            If Not (.coloreled_interno = colore) Then
                .coloreled_interno = colore
                SetLedState(c, False, True)
            End If
        End With
    End Sub


    ''' <summary>
    ''' Keeps the LED square by setting both dimensions to s. Only the width is compared, so a
    ''' control with matching width but different height is left unchanged.
    ''' </summary>
    Public Sub SetLedSize(ByVal c As VallaLin.CtrlWinClass, ByVal s As Integer)
        Dim d As Boolean
        With GetLedc(c.MyKeyInCollection, d)
            If Not (.ControlWidth = s) Then
                .ControlWidth = s
                .ControlHeight = s
            End If
        End With
    End Sub

    ''' <summary>
    ''' Same square sizing for any control returned by GetPlainControl. The cast to IDisplayControl
    ''' fails for controls that do not implement it.
    ''' </summary>
    Public Sub SetControlSize(ByVal c As VallaLin.CtrlWinClass, ByVal s As Integer)
        Dim d As Boolean
        With CType(GetPlainControl(c.MyKeyInCollection, d), IDisplayControl)
            If Not (.ControlWidth = s) Then
                .ControlWidth = s
                .ControlHeight = s
            End If
        End With
    End Sub

    ''' <summary>
    ''' Converts the Int32 colour with GetNETColorFromInt and colours the part that shows the value.
    ''' For the two indicatore types that part is the title, not MyValue. Control types not listed
    ''' here are ignored.
    ''' </summary>
    Public Sub SetForeColor(ByVal c As VallaLin.CtrlWinClass, ByVal color As Int32)
        Dim d As Boolean
        Dim localColor As Drawing.Color = GetNETColorFromInt(color)
        Select Case c.tipo
            Case MelriZa.CtrlTypeEnum.potenziometro
                Dim k As Controllo_tipo_potenziometro = GetPotentiometerControl(c.MyKeyInCollection, d)
                k._potValueBox.ForeColor = localColor
            Case MelriZa.CtrlTypeEnum.lettura, MelriZa.CtrlTypeEnum.multilinelettura, MelriZa.CtrlTypeEnum.grafico
                Dim k As Controllo_tipo_misura = GetMeasureControl(c.MyKeyInCollection, d)
                k.MyValue.ForeColor = localColor
            Case MelriZa.CtrlTypeEnum.indicatore, MelriZa.CtrlTypeEnum.indicatore_tielle
                Dim k As Controllo_tipo_misura = GetMeasureControl(c.MyKeyInCollection, d)
                k.MyTitle.ForeColor = localColor
            Case MelriZa.CtrlTypeEnum.MemoryDump
                Dim k As Controllo_tipo_memorydump = GetMemoryDumpControl(c.MyKeyInCollection, d)
                ' Memory dump cells take their colour from the grid's default cell style, not from
                ' the grid itself.
                k.MyDump.DefaultCellStyle.ForeColor = localColor
        End Select

    End Sub

    ''' <summary>
    ''' Uses the same type-to-part mapping as SetForeColor, applied to the background.
    ''' </summary>
    Public Sub SetBackColor(ByVal c As VallaLin.CtrlWinClass, ByVal color As Int32)
        Dim d As Boolean
        Dim localColor As Drawing.Color = GetNETColorFromInt(color)
        Select Case c.tipo
            Case MelriZa.CtrlTypeEnum.potenziometro
                Dim k As Controllo_tipo_potenziometro = GetPotentiometerControl(c.MyKeyInCollection, d)
                k._potValueBox.BackColor = localColor

            Case MelriZa.CtrlTypeEnum.lettura, MelriZa.CtrlTypeEnum.multilinelettura, MelriZa.CtrlTypeEnum.grafico
                Dim k As Controllo_tipo_misura = GetMeasureControl(c.MyKeyInCollection, d)
                k.MyValue.BackColor = localColor
            Case MelriZa.CtrlTypeEnum.indicatore, MelriZa.CtrlTypeEnum.indicatore_tielle
                Dim k As Controllo_tipo_misura = GetMeasureControl(c.MyKeyInCollection, d)
                k.MyTitle.BackColor = localColor
            Case MelriZa.CtrlTypeEnum.MemoryDump
                Dim k As Controllo_tipo_memorydump = GetMemoryDumpControl(c.MyKeyInCollection, d)
                k.MyDump.DefaultCellStyle.BackColor = localColor
        End Select

    End Sub

    ''' <summary>
    ''' Colours the title of each control type. For lettura, multilinelettura and grafico the
    ''' auxiliary text gets the same colour. PlotTrace is listed but changes nothing.
    ''' </summary>
    Public Sub SetTitleForeColor(ByVal c As VallaLin.CtrlWinClass, ByVal color As Int32)
        Dim d As Boolean
        Dim localColor As Drawing.Color = GetNETColorFromInt(color)
        Select Case c.tipo
            Case MelriZa.CtrlTypeEnum.potenziometro
                Dim k As Controllo_tipo_potenziometro = GetPotentiometerControl(c.MyKeyInCollection, d)
                k.MyPotTitle.ForeColor = localColor
            Case MelriZa.CtrlTypeEnum.lettura, MelriZa.CtrlTypeEnum.multilinelettura, MelriZa.CtrlTypeEnum.grafico
                Dim k As Controllo_tipo_misura = GetMeasureControl(c.MyKeyInCollection, d)
                k.MyTitle.ForeColor = localColor
                k.MyAuxiliaryText.ForeColor = localColor
            Case MelriZa.CtrlTypeEnum.led
                Dim k As Controllo_tipo_led = GetLedc(c.MyKeyInCollection, d)
                k.MyTitle.ForeColor = localColor
            Case MelriZa.CtrlTypeEnum.MemoryDump
                Dim k As Controllo_tipo_memorydump = GetMemoryDumpControl(c.MyKeyInCollection, d)
                k.MyMemoryDumpTitle.ForeColor = localColor
            Case MelriZa.CtrlTypeEnum.PlotTrace
        End Select
    End Sub
    ''' <summary>
    ''' Background counterpart of SetTitleForeColor, with the same mapping, the same auxiliary-text
    ''' pairing and the same empty PlotTrace case.
    ''' </summary>
    Public Sub SetTitleBackColor(ByVal c As VallaLin.CtrlWinClass, ByVal color As Int32)
        Dim d As Boolean
        Dim localColor As Drawing.Color = GetNETColorFromInt(color)
        Select Case c.tipo
            Case MelriZa.CtrlTypeEnum.potenziometro
                Dim k As Controllo_tipo_potenziometro = GetPotentiometerControl(c.MyKeyInCollection, d)
                k.MyPotTitle.BackColor = localColor
            Case MelriZa.CtrlTypeEnum.lettura, MelriZa.CtrlTypeEnum.multilinelettura, MelriZa.CtrlTypeEnum.grafico
                Dim k As Controllo_tipo_misura = GetMeasureControl(c.MyKeyInCollection, d)
                k.MyTitle.BackColor = localColor
                k.MyAuxiliaryText.BackColor = localColor
            Case MelriZa.CtrlTypeEnum.led
                Dim k As Controllo_tipo_led = GetLedc(c.MyKeyInCollection, d)
                k.MyTitle.BackColor = localColor
            Case MelriZa.CtrlTypeEnum.MemoryDump
                Dim k As Controllo_tipo_memorydump = GetMemoryDumpControl(c.MyKeyInCollection, d)
                k.MyMemoryDumpTitle.BackColor = localColor
            Case MelriZa.CtrlTypeEnum.PlotTrace
        End Select
    End Sub
    ''' <summary>
    ''' Returns width and height through the ByRef parameters. They are measured on
    ''' MdiController.DrawingSurface with font b.
    ''' </summary>
    Public Sub MeasureTextSize(ByVal b As Drawing.Font, ByVal s As String, ByRef w As Single, ByRef h As Single)
        Dim ss As SizeF = CommonHelpers.MeasureTextSize(MdiController.DrawingSurface, s, b)
        w = ss.Width
        h = ss.Height
    End Sub

    ''' <summary>
    ''' Width = row header width + first column width + last column width ×
    ''' (MinOfInt(MaxSideColumns, column count) − 1) + 17. Example: 40 + 60 + 50 × (3 − 1) + 17 =
    ''' 217. Any non-potentiometer control returns 0.
    ''' </summary>
    Public Function GetPotentiometerWidth(ByVal c As VallaLin.CtrlWinClass) As Single
        Dim d As Boolean
        Select Case c.tipo
            Case MelriZa.CtrlTypeEnum.potenziometro
                Dim k As Controllo_tipo_potenziometro = GetPotentiometerControl(c.MyKeyInCollection, d)
                Return k.GetSideGridRowHeadersWidth() + k.GetSideGridColumnWidth(0) + (k.GetSideGridColumnWidth(k.MySideGrid.Columns.Count - 1) * (MinOfInt(DisplayState.MaxSideColumns, k.MySideGrid.Columns.Count) - 1)) + 17
        End Select
        d = False
        Return 0
    End Function

    ''' <summary>
    ''' Returns its argument unchanged.
    ''' </summary>
    Public Function PassThrough(ByVal s As String) As String
        Return s
    End Function

    ''' <summary>
    ''' Builds label text as prefix + trimmed text + suffix. Example: a lettura with
    ''' CondizioneRispettoADatabase = Changed, a non-empty BitSequence and no shortcut gives
    ''' "?»Temp". Control types other than the three handled here return an empty string.
    ''' </summary>
    Public Function BuildLabelText(ByVal A As VallaLin.CtrlWinClass, ByVal testonormale As String) As String

        Dim flagPrecede As String
        Select Case A.CondizioneRispettoADatabase
            Case TalvaLor.ValueCondizione.LessThan
                flagPrecede = "~"
            Case TalvaLor.ValueCondizione.Changed
                flagPrecede = "?"
            Case Else
                flagPrecede = ""
        End Select

        ' The "»" marker is added after "~" or "?", so both can appear together, as in "~»".
        If A.BitSequence <> "" Then flagPrecede &= "»"

        Dim suffisso As String
        Select Case A.tipo
            Case MelriZa.CtrlTypeEnum.potenziometro
                ' Str puts a leading space before positive numbers, and Trim removes it. Example:
                ' PotSliderID 3 with text " Gain " gives "Gain - P3". IDs of 7 or more get no
                ' suffix.
                If A.PotSliderID < 7 Then suffisso = " - P" & Trim(Str(A.PotSliderID)) Else suffisso = ""
                Return flagPrecede & Trim(testonormale) & suffisso
            Case MelriZa.CtrlTypeEnum.lettura, MelriZa.CtrlTypeEnum.multilinelettura
                ' The shortcut suffix needs both an enabled command and a positive shortcut index.
                ' The quoted key text comes from DisplayWindowManager.GetShortcutKeyString.
                If A.CommandEnabled And A.CommandShortCutIndex > 0 Then
                    suffisso = " - '" & DisplayControl.DisplayWindowManager.GetShortcutKeyString(A.CommandShortCutIndex) & "'"
                Else
                    suffisso = ""
                End If
                ' Lettura labels always start with at least one character: a space stands in where
                ' no status prefix was set.
                If flagPrecede = "" Then flagPrecede = " "
                Return flagPrecede & Trim(testonormale) & suffisso
            Case MelriZa.CtrlTypeEnum.grafico
                Return flagPrecede & Trim(testonormale)
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Reads ControlsByKey directly without checking Contains, so the key must be present and must
    ''' point to a Controllo_tipo_misura.
    ''' </summary>
    Public Function GetValueText(ByVal c As VallaLin.CtrlWinClass) As String
        Return CType(ControlsByKey.Item((c.MyKeyInCollection)), Controllo_tipo_misura).MyValueText
    End Function

    Public Sub SetValueText(ByVal c As VallaLin.CtrlWinClass, ByVal s As String)
        CType(ControlsByKey.Item(c.MyKeyInCollection), Controllo_tipo_misura).MyValueText = s
    End Sub

    Public Function GetAuxiliaryText(ByVal c As VallaLin.CtrlWinClass) As String
        Return CType(ControlsByKey.Item((c.MyKeyInCollection)), Controllo_tipo_misura).MyAuxiliaryText.Text
    End Function

    ''' <summary>
    ''' c0 is a placeholder that TryGetControl may replace. The tooltip is applied only when
    ''' TryGetControl reports success through d.
    ''' </summary>
    Public Sub SetTooltipText(ByVal c As VallaLin.CtrlWinClass, ByVal s As String)
        Dim d As Boolean
        Dim c0 As New Control
        TryGetControl(c.MyKeyInCollection, d, c0)
        If d Then ApplyTooltipRecursive(c0, s)
    End Sub

    ''' <summary>
    ''' Returns an empty string when the control is not found or has no super tooltip. Otherwise it
    ''' returns the tooltip's BodyText.
    ''' </summary>
    Public Function GetTooltipText(ByVal c As VallaLin.CtrlWinClass) As String
        Dim d As Boolean
        Dim c0 As New Control
        TryGetControl(c.MyKeyInCollection, d, c0)
        If d Then
            If frmMDI.GetSuperTooltipProvider().GetSuperTooltip(c0) Is Nothing Then Return "" Else Return frmMDI.GetSuperTooltipProvider().GetSuperTooltip(c0).BodyText
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Sets or clears the super tooltip on c and on all of its descendants, so hovering over any
    ''' child shows the same text. A non-empty s installs a new SuperTooltipInfo on each control. An
    ''' empty s removes the tooltip from the whole subtree.
    ''' </summary>
    Public Sub ApplyTooltipRecursive(ByVal c As Control, ByVal s As String)
        If s <> "" Then
            Dim superTooltip1 As New DevComponents.DotNetBar.SuperTooltipInfo
            superTooltip1.Color = DevComponents.DotNetBar.eTooltipColor.System

            Dim fff As Font = New Font(frmMDI.Font, FontStyle.Regular)
            ' The bitmap exists only to supply a Graphics object for measuring. It, the Graphics
            ' and the font are disposed right after use.
            Dim bb As Bitmap = New Bitmap(600, 200)
            Dim g As Graphics = Graphics.FromImage(bb)
            ' The 600-pixel width limit makes long text wrap. The measured size plus 4 pixels of
            ' padding becomes the tooltip's fixed size.
            Dim sss As SizeF = g.MeasureString(s, fff, 600)
            g.Dispose()
            bb.Dispose()
            fff.Dispose()

            superTooltip1.CustomSize = New System.Drawing.Size(CInt(sss.Width) + 4, CInt(sss.Height) + 4)
            superTooltip1.BodyText = s

            frmMDI.GetSuperTooltipProvider().SetSuperTooltip(c, superTooltip1)

            Dim CC As Control
            For Each CC In c.Controls
                ApplyTooltipRecursive(CC, s)
            Next
        Else
            frmMDI.GetSuperTooltipProvider().SetSuperTooltip(c, Nothing)

            Dim CC As Control
            For Each CC In c.Controls
                ApplyTooltipRecursive(CC, s)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sets the bounds of the first linear scale of the potentiometer cursor. Pointer values are
    ''' not re-clamped here.
    ''' </summary>
    Public Sub SetCursorRange(ByVal c As VallaLin.CtrlWinClass, ByVal min As Double, ByVal max As Double)
        Dim kk As Controllo_tipo_potenziometro = CType(ControlsByKey.Item((c.MyKeyInCollection)), Controllo_tipo_potenziometro)
        kk.MyCursor.LinearScales(0).MinValue = min
        kk.MyCursor.LinearScales(0).MaxValue = max
        kk = Nothing
    End Sub

    ''' <summary>
    ''' Focuses the potentiometer container first and then its cursor. Failures, such as a missing
    ''' key or a wrong type, are only logged.
    ''' </summary>
    Public Sub FocusPotentiometer(ByVal c As VallaLin.CtrlWinClass)
        Try
            CType(ControlsByKey.Item(c.MyKeyInCollection), Controllo_tipo_potenziometro).Focus()
            CType(ControlsByKey.Item(c.MyKeyInCollection), Controllo_tipo_potenziometro).MyCursor.Focus()
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Silently does nothing when the key is absent. PotentiometerCalibrationModule.DisplayMode is
    ''' used as the pointer index.
    ''' </summary>
    Public Sub SetPointerUserChange(ByVal c As VallaLin.CtrlWinClass, ByVal stato As Boolean)
        If ControlsByKey.Contains(c.MyKeyInCollection) Then CType(ControlsByKey.Item((c.MyKeyInCollection)), Controllo_tipo_potenziometro).MyCursor.LinearScales(0).Pointers(PotentiometerCalibrationModule.DisplayMode).AllowUserChange = stato
    End Sub

    ''' <summary>
    ''' Returns the DisplayMode pointer value clamped to the scale range. Example: with min 0 and
    ''' max 100, a value of 130 returns 100.
    ''' </summary>
    Public Function GetPointerValue(ByVal c As VallaLin.CtrlWinClass) As Double
        Dim d As Double = CType(ControlsByKey.Item((c.MyKeyInCollection)), Controllo_tipo_potenziometro).MyCursor.LinearScales(0).Pointers(PotentiometerCalibrationModule.DisplayMode).Value
        Dim min As Double = CType(ControlsByKey.Item((c.MyKeyInCollection)), Controllo_tipo_potenziometro).MyCursor.LinearScales(0).MinValue
        Dim max As Double = CType(ControlsByKey.Item((c.MyKeyInCollection)), Controllo_tipo_potenziometro).MyCursor.LinearScales(0).MaxValue


        If d < min Then d = min
        If d > max Then d = max
        ' Comparisons with NaN are always false, so NaN passes through both clamps. This last
        ' check maps it to min.
        If Double.IsNaN(d) Then d = min
        Return d
    End Function

    ''' <summary>
    ''' Clamps value to GetMinLimit and GetMaxLimit, then writes it to the DisplayMode pointer. An
    ''' in-range value gets a light green fill, and a clamped value gets a gray fill. Both fills use
    ''' a MidnightBlue border 2 pixels wide.
    ''' </summary>
    Public Sub SetPotentiometerValue(ByVal c As VallaLin.CtrlWinClass, ByVal value As Double)


        Dim min As Double = GetMinLimit(c)
        Dim max As Double = GetMaxLimit(c)

        Dim val As Double
        Dim gc1 As Drawing.Color
        Dim gc2 As Drawing.Color


        ' Non-string variables are rounded to a whole number by RoundToLong before clamping. If
        ' rounding throws, 0 is used. String-typed variables keep the raw Double.
        If c.DtbELFVarType <> ECTDbClassLibrary.ElfClass.ELFVarTypeEnum.StringType Then
            Dim xx As Long
            Try
                xx = RoundToLong(value)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                xx = 0
            End Try
            If xx >= min And xx <= max Then
                val = xx
                gc1 = Drawing.Color.LightGreen
                gc2 = Drawing.Color.MidnightBlue
            ElseIf xx < min Then
                val = min
                gc1 = Drawing.Color.Gray
                gc2 = Drawing.Color.MidnightBlue
            ElseIf xx > max Then
                val = max
                gc1 = Drawing.Color.Gray
                gc2 = Drawing.Color.MidnightBlue
            End If

        Else
            Dim xx As Double = value
            If xx >= min And xx <= max Then
                val = CDbl(xx)
                gc1 = Drawing.Color.LightGreen
                gc2 = Drawing.Color.MidnightBlue
            ElseIf xx < min Then
                val = min
                gc1 = Drawing.Color.Gray
                gc2 = Drawing.Color.MidnightBlue
            ElseIf xx > max Then
                val = max
                gc1 = Drawing.Color.Gray
                gc2 = Drawing.Color.MidnightBlue
            End If
        End If

        ' The write happens only if the key exists and the stored control's CtrlWinKey matches it.
        ' Otherwise the computed value is dropped.
        If ControlsByKey.Contains(c.MyKeyInCollection) Then
            With CType(ControlsByKey.Item((c.MyKeyInCollection)), Controllo_tipo_potenziometro)
                If .CtrlWinKey = c.MyKeyInCollection Then
                    .MyCursor.LinearScales(0).Pointers(PotentiometerCalibrationModule.DisplayMode).Value = val
                    .MyCursor.LinearScales(0).Pointers(PotentiometerCalibrationModule.DisplayMode).FillColor = New DevComponents.Instrumentation.GradientFillColor(gc1, gc1) With {.BorderColor = gc2, .BorderWidth = 2}
                    ' Copies the value just written into the StatusCode pointer so that both
                    ' pointers show the same position.
                    .MyCursor.LinearScales(0).Pointers(PotentiometerCalibrationModule.StatusCode).Value = .MyCursor.LinearScales(0).Pointers(PotentiometerCalibrationModule.DisplayMode).Value
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Reads the byte count for this variable from ServerNodes(0) only. For signed non-string
    ''' variables, bg is passed with that byte count to CONV_COMP2_Limite_con_segno before it is
    ''' returned.
    ''' </summary>
    Public Function GetMinLimit(ByVal c As VallaLin.CtrlWinClass) As Double 'andrebbe settinviso nell indiazione
        Dim nbytes As Integer = MdiController.ServerNodes(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(c, (MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).ElfOriented))
        Dim bg As Double = c.PotLimMinCustom_NOT_scaled
        If c.DtbELFVarType <> ECTDbClassLibrary.ElfClass.ELFVarTypeEnum.StringType Then
            If IsSigned(c.RepresentationAndControlType) Then CONV_COMP2_Limite_con_segno(bg, nbytes)
        End If
        Return bg
    End Function

    ''' <summary>
    ''' Reads the byte count from ServerNodes(0) and starts from PotLimMaxCustom_NOT_scaled.
    ''' </summary>
    Public Function GetMaxLimit(ByVal c As VallaLin.CtrlWinClass) As Double 'andrebbe settinviso nell indiazione
        Dim nbytes As Integer = MdiController.ServerNodes(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(c, (MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).ElfOriented))
        Dim bg As Double = c.PotLimMaxCustom_NOT_scaled
        ' The same conversion as for the minimum, applied to signed non-string variables.
        If c.DtbELFVarType <> ECTDbClassLibrary.ElfClass.ELFVarTypeEnum.StringType Then
            If IsSigned(c.RepresentationAndControlType) Then CONV_COMP2_Limite_con_segno(bg, nbytes)
        End If
        Return bg
    End Function

    ''' <summary>
    ''' Divider is set on the control before Let_Gauge_MinMaxValuesRangesUnitTicks runs, which also
    ''' receives it. The control must implement IGaugeControl.
    ''' </summary>
    Public Sub SetGaugeRangeAndTicks(ByVal c As VallaLin.CtrlWinClass, ByVal d As Double, ByVal u As Double, ByVal divider As Integer, ByVal ticks As Double, ByVal rangeticks As Double, ByVal ppp As Double)
        With CType(ControlsByKey.Item((c.MyKeyInCollection)), IGaugeControl)
            .Divider = divider
            .Let_Gauge_MinMaxValuesRangesUnitTicks(c, d, u, divider, ticks, rangeticks, ppp)
        End With
    End Sub

    ''' <summary>
    ''' Passes the value straight to the gauge. Any clamping is left to Let_Gauge_Pointer_Value.
    ''' </summary>
    Public Sub SetGaugePointerValue(ByVal c As VallaLin.CtrlWinClass, ByVal val As Double)
        With CType(ControlsByKey.Item((c.MyKeyInCollection)), IGaugeControl)
            .Let_Gauge_Pointer_Value(val)
        End With
    End Sub

    ''' <summary>
    ''' CLng rounds to the nearest whole number, with halves going to the even neighbour. Example:
    ''' 2.5 gives a snap interval of 2 and 3.5 gives 4.
    ''' </summary>
    Public Sub SetSnapInterval(ByVal c As VallaLin.CtrlWinClass, ByVal val As Double)
        CType(ControlsByKey.Item((c.MyKeyInCollection)), Controllo_tipo_potenziometro).MyCursor.LinearScales(0).Pointers(PotentiometerCalibrationModule.DisplayMode).SnapInterval = CLng(val)
    End Sub

    ''' <summary>
    ''' Zero or negative values are ignored. Values between 0 and 0.5 still pass this check, but
    ''' CLng turns them into 0.
    ''' </summary>
    Public Sub SetMinorTickInterval(ByVal c As VallaLin.CtrlWinClass, ByVal val As Double)
        If val > 0 Then
            CType(ControlsByKey.Item((c.MyKeyInCollection)), Controllo_tipo_potenziometro).MyCursor.LinearScales(0).MinorTickMarks.Interval = CLng(val)
        End If
    End Sub
End Class
End Namespace
