' Lays out a measure control on the calibration display window from the settings in a
' VallaLin.CtrlWinClass. The control is found through GetMeasureControl by MyKeyInCollection.
' LayoutControlParts measures the title, the value (or a command control) and the auxiliary text
' with the control font into three boxes, then places them. On Chart windows it uses fixed column
' widths from the caller; on other windows it uses CustomTitlePosition and
' CustomAuxiliaryTextPosition to choose between stacked and side-by-side arrangements. Outside
' Chart, the final widths are written back into the LarghezzaTesto fields scaled by
' MdiController.DefaultPageRows, and a later call reads them as preset widths. LayoutTitleOnly
' does the same for a control that shows only its title.
Imports VallaLin
Imports GallaNor
Imports MelriZa
Imports App.Devices
Imports AppState
Imports ControlConfiguration

Namespace App.Calibration
Partial Friend Class DisplayWindow

	''' <summary>
	''' Sizes and positions the title, value/command and auxiliary-text parts of one measure
	''' control. titlePadding is added only to the title width and verticalPadding to every measured
	''' height. chartWidth, chartTitleWidth and chartAuxWidth are read only on Chart windows, where
	''' they replace the measured widths of the whole control, the title and the auxiliary text.
	''' </summary>
	Private Sub LayoutControlParts(ByVal ctrlWin As VallaLin.CtrlWinClass, ByVal forceValueRefresh As Boolean, ByVal titlePadding As Single, ByVal verticalPadding As Single, ByVal chartWidth As Single, ByVal chartTitleWidth As Single, ByVal chartAuxWidth As Single)

        '30/05/08
        Dim LeftBox As LayoutBox
        ' LeftBox holds the title, MidBox the value or command, and ValueBox the auxiliary text.
        ' They are declared without New and filled field by field. A box whose part is disabled
        ' keeps zero fields, so it adds nothing to the sums below; ValueBox.Y, for example, stays
        ' 0 in the Chart branch.
        Dim MidBox As LayoutBox
        Dim ValueBox As LayoutBox

        ' These are local copies, so the Chart override below never changes the positions stored
        ' in ctrlWin.
        Dim myCustomAuxiliaryTextPosition As Short
        Dim myCustomTitlePosition As Short

        myCustomAuxiliaryTextPosition = ctrlWin.CustomAuxiliaryTextPosition
        If GetChildKind() = CalibrationWindowLoader.WindowResult.Chart Then
            myCustomAuxiliaryTextPosition = 1
        End If
        myCustomTitlePosition = ctrlWin.CustomTitlePosition
        If GetChildKind() = CalibrationWindowLoader.WindowResult.Chart Then
            myCustomTitlePosition = 1
        End If

        Dim RiferimentoInceso As Boolean = False
        ' PhChartOnSinottico is the container whose title, value and auxiliary-text parts are
        ' sized and moved by the rest of this method.
        Dim PhChartOnSinottico As Controllo_tipo_misura = GetMeasureControl(ctrlWin.MyKeyInCollection, RiferimentoInceso)


        Dim bool_title As Boolean = True
        Dim bool_auxiliary_text As Boolean = True

        ' The built title is stored in the control before the emptiness test, so a blank title
        ' still replaces the old text. A whitespace-only title turns bool_title off and leaves
        ' LeftBox at zero.
        Dim stringa As String = BuildLabelText(ctrlWin, ctrlWin.CustomTitle)
        PhChartOnSinottico.MyTitleText(stringa)
        If Len(Trim(stringa)) = 0 Then
			bool_title = False
		Else
			LeftBox.X = 0
			LeftBox.Y = 0
			' A stored LarghezzaTesto1 fixes the width and only the height is measured. For
			' example, 1200 with DefaultPageRows 15 and titlePadding 4 gives 1200/15 + 4 = 84. The
			' Else branch sizes the box to the measured text instead.
			If ctrlWin.LarghezzaTesto1 > 0 Then
				LeftBox.Width = CSng(ctrlWin.LarghezzaTesto1 / MdiController.DefaultPageRows) + titlePadding
				Dim h As Single = 0
				Dim w As Single = 0
				MeasureTextSize(ctrlWin.ControlFont, PhChartOnSinottico.MyTitle.Text, w, h)
				LeftBox.Height = h + verticalPadding
			Else
				Dim h As Single = 0
				Dim w As Single = 0
				MeasureTextSize(ctrlWin.ControlFont, PhChartOnSinottico.MyTitle.Text, w, h)
				LeftBox.Width = w + titlePadding
				LeftBox.Height = h + verticalPadding
			End If
		End If

        ' Or evaluates both tests. The auxiliary text is shown only when UMisEn is non-zero and
        ' the text is not blank, and it is copied into the control only in that case.
        If ctrlWin.UMisEn = 0 Or Trim(ctrlWin.CustomAuxiliaryText) = "" Then
			bool_auxiliary_text = False
		Else
			PhChartOnSinottico.MyAuxiliaryTextText(ctrlWin.CustomAuxiliaryText)
			If ctrlWin.LarghezzaTesto2 > 0 Then
				' The stored width is divided back and rounded by CInt, with no horizontal
				' padding; this mirrors the write-back at the end, which subtracts 0.
				ValueBox.Width = CInt(ctrlWin.LarghezzaTesto2 / MdiController.DefaultPageRows + 0.0F)
				Dim h As Single = 0
				Dim w As Single = 0
				MeasureTextSize(ctrlWin.ControlFont, ctrlWin.CustomAuxiliaryText, w, h)
				ValueBox.Height = h + verticalPadding
			Else
				Dim h As Single = 0
				Dim w As Single = 0
				MeasureTextSize(ctrlWin.ControlFont, ctrlWin.CustomAuxiliaryText, w, h)
				' The auxiliary box gets no horizontal padding, only the measured text width.
				ValueBox.Width = w + 0
				ValueBox.Height = h + verticalPadding
			End If
		End If

        ' With forceValueRefresh the value text is always reset to the PassThrough form of an
        ' empty string.
        If forceValueRefresh Then
            SetMeasureText(PhChartOnSinottico, PassThrough(""))
        Else
            ' MyValue must be a TextBox here, or the cast throws InvalidCastException. Without
            ' forceValueRefresh, existing text is kept and only an empty text is reset.
            If String.IsNullOrEmpty(CType(PhChartOnSinottico.MyValue, System.Windows.Forms.TextBox).Text) Then
                SetMeasureText(PhChartOnSinottico, PassThrough(""))
            End If
        End If

        Select Case ctrlWin.RepresentationAndControlType
            Case 512, 768, 1024, 1280
                Dim predefined_format As String
                ' The byte size passed for the default format is the larger of CustomSize and
                ' DtbNByte, capped at 8. For example, CustomSize 2 and DtbNByte 4 give 4, and
                ' CustomSize 16 gives 8.
                predefined_format = DeterminaFormatDefault(ctrlWin.DtbELFVarType, ctrlWin.RepresentationAndControlType, MinOfInt(MaxOfInt(ctrlWin.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), ctrlWin.DtbNByte), 8))
                'se non è impostato un formato utente impostiamo quello di default
                If ctrlWin.CustomFormat = "" Then
                    ctrlWin.CustomFormat = predefined_format
                End If
        End Select
        '13/102010
        If GetChildKind() = CalibrationWindowLoader.WindowResult.Chart Then
            ' Chart windows draw at ratio 1. Other windows take the ratio of this window's entry
            ' in DisplayState.FormStates; the value control gets the same ratio below.
            PhChartOnSinottico.SizeRatio = 1
        Else
            PhChartOnSinottico.SizeRatio = DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio
        End If
        Dim value_control As System.Windows.Forms.Control
        Dim changed_box_value As Boolean
        ' With a command enabled, the command control replaces the plain value, which is hidden.
        ' MidBox takes the command's own size, and its height grows only when the placeholder text
        ' plus verticalPadding is taller. changed_box_value = True makes the later branches centre
        ' the command inside MidBox instead of resizing it.
        If ctrlWin.CommandEnabled Then
            'se il comando è abilitato aggiunge la command bar
            value_control = GetOrCreateCommand(PhChartOnSinottico, ctrlWin)
            PhChartOnSinottico.MyValueVisible(False)

            b_LastAssignedSwitchStatus:
            ' The switch status is recomputed each time the command is laid out, and CByte
            ' converts the result before it is stored.
            ctrlWin.LastAssignedSwitchStatus = CByte(EvaluateControlState(ctrlWin, "", False))
            MidBox.Width = CType(value_control, IDisplayControl).ControlWidth
            MidBox.Height = CType(value_control, IDisplayControl).ControlHeight
            Dim h As Single = 0
            Dim w As Single = 0
            MeasureTextSize(ctrlWin.ControlFont, BuildPlaceholderText(ctrlWin), w, h)
            If h + verticalPadding > CType(value_control, IDisplayControl).ControlHeight Then
                MidBox.Height = h + verticalPadding
            End If
            changed_box_value = True
        Else
            ' A stored LarghezzaTestoV is used only on Synoptic windows. For example, 900/15 + 2 =
            ' 62, and if the placeholder text measures 70 the width becomes 72, so the text is
            ' never clipped. And evaluates both operands.
            If ctrlWin.LarghezzaTestoV > 0 And GetChildKind() = CalibrationWindowLoader.WindowResult.Synoptic Then
                MidBox.Width = CInt(ctrlWin.LarghezzaTestoV / MdiController.DefaultPageRows + 2.0F)
                Dim h As Single = 0
                Dim w As Single = 0
                MeasureTextSize(ctrlWin.ControlFont, BuildPlaceholderText(ctrlWin), w, h)
                If w > MidBox.Width Then
                    MidBox.Width = w + 2&
                End If
                MidBox.Height = h + verticalPadding
            Else
                Dim h As Single = 0
                Dim w As Single = 0
                MeasureTextSize(ctrlWin.ControlFont, BuildPlaceholderText(ctrlWin), w, h)
                MidBox.Width = w + 2&
                MidBox.Height = h + verticalPadding
            End If
            ' The plain value control is used, and changed_box_value = False makes the branches
            ' below stretch it to fill MidBox.
            value_control = PhChartOnSinottico.MyValue
            changed_box_value = False
        End If

        If GetChildKind() = CalibrationWindowLoader.WindowResult.Chart Then
            CType(value_control, IDisplayControl).SizeRatio = 1
        Else
            CType(value_control, IDisplayControl).SizeRatio = DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio
        End If
        UpdateCommandVisibility(ctrlWin)
        ' On Chart windows the title sits at the left, the auxiliary text is always shown at the
        ' right edge, and the value fills the gap. For example, chartWidth 300, chartTitleWidth
        ' 100 and chartAuxWidth 50 put the value at left 100 with width 150 and the auxiliary text
        ' at X 250. Nothing is written back to ctrlWin in this branch.
        If GetChildKind() = CalibrationWindowLoader.WindowResult.Chart Then


            If CType(value_control, IDisplayControl).ControlTop <> 0 Then CType(value_control, IDisplayControl).ControlTop = 0
            LeftBox.Width = chartTitleWidth
            ValueBox.Width = chartAuxWidth
            ' The auxiliary text is forced on here even when it was disabled above, because the
            ' Chart layout always reserves its column.
            bool_auxiliary_text = True
            Dim total_ControlWidth As Single = chartWidth 'quella del chart che è ok
            Dim netAvailableControlWidth As Single = total_ControlWidth

            If bool_title Then
                netAvailableControlWidth -= LeftBox.Width
                If CType(value_control, IDisplayControl).ControlLeft <> LeftBox.Width Then CType(value_control, IDisplayControl).ControlLeft = LeftBox.Width
            Else
                If CType(value_control, IDisplayControl).ControlLeft <> 0 Then CType(value_control, IDisplayControl).ControlLeft = 0
            End If
            If bool_auxiliary_text Then
                netAvailableControlWidth -= ValueBox.Width
            End If
            PhChartOnSinottico.ControlWidth = total_ControlWidth 'riferito al cntrollario intero

            Dim total_control_height As Single = 0
            If bool_title Then
                PhChartOnSinottico.MyTitleLeft = LeftBox.X
                PhChartOnSinottico.MyTitleTop = LeftBox.Y
                PhChartOnSinottico.MyTitleWidth = LeftBox.Width
                PhChartOnSinottico.MyTitleHeight = LeftBox.Height
                PhChartOnSinottico.MyTitleVisible(True)
                If total_control_height < LeftBox.Height Then total_control_height = LeftBox.Height
            Else
                PhChartOnSinottico.MyTitleVisible(False)
            End If
            If bool_auxiliary_text Then
                ValueBox.X = total_ControlWidth - ValueBox.Width
                PhChartOnSinottico.MyAuxiliaryTextLeft(ValueBox.X)
                PhChartOnSinottico.MyAuxiliaryTextTop(ValueBox.Y)
                PhChartOnSinottico.MyAuxiliaryTextWidth = ValueBox.Width
                PhChartOnSinottico.MyAuxiliaryTextHeight(ValueBox.Height)
                PhChartOnSinottico.MyAuxiliaryTextVisible(True)
                If total_control_height < ValueBox.Height Then total_control_height = ValueBox.Height
            Else
                PhChartOnSinottico.MyAuxiliaryTextVisible(False)
            End If
            ' When the title and auxiliary columns use up the whole width or more, the value
            ' control is hidden instead of getting a zero or negative width.
            If netAvailableControlWidth > 0 Then
                If bool_title Then
                    If CType(value_control, IDisplayControl).ControlLeft <> LeftBox.Width Then CType(value_control, IDisplayControl).ControlLeft = LeftBox.Width
                End If

                ' A command keeps its own width; only the plain value control is stretched to the
                ' free width.
                If Not ctrlWin.CommandEnabled Then
                    If CType(value_control, IDisplayControl).ControlWidth <> netAvailableControlWidth Then CType(value_control, IDisplayControl).ControlWidth = netAvailableControlWidth
                End If
                If Not value_control.Visible Then value_control.Visible = True
                ' The container height is the tallest of the three boxes, plus 2 below.
                If total_control_height < MidBox.Height Then total_control_height = MidBox.Height
                If CType(value_control, IDisplayControl).ControlHeight <> MidBox.Height Then
                    CType(value_control, IDisplayControl).ControlHeight = MidBox.Height
                End If
            Else
                If value_control.Visible Then value_control.Visible = False
            End If
            PhChartOnSinottico.ControlHeight = total_control_height + 2
            If CType(value_control, IDisplayControl).ControlTop <> 0 Then CType(value_control, IDisplayControl).ControlTop = 0
            ' The image index is reset to 255 on every layout pass, here and at the end of the
            ' non-Chart branch.
            If PhChartOnSinottico.comando_image_index <> 255 Then PhChartOnSinottico.comando_image_index = 255
            If PhChartOnSinottico.Anchor <> (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Then
                PhChartOnSinottico.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
            End If
            If Not PhChartOnSinottico.Visible Then PhChartOnSinottico.Visible = True

        Else


            ' CustomTitlePosition 0 puts the title on top and the value row directly below it,
            ' starting at the title's height. The nested test then stacks the auxiliary text under
            ' the value (position 0) or puts it beside the value.
            If myCustomTitlePosition = 0 Then

                LeftBox.X = 0
                LeftBox.Y = 0
                If Not bool_title Then
                    LeftBox.Width = 0
                    LeftBox.Height = 0
                End If
                MidBox.X = 0
                MidBox.Y = LeftBox.Y + LeftBox.Height

                Dim total_control_width As Single
                ' In a full stack all three parts share one width, which is the widest of them.
                ' For example, title 90, value 60 and auxiliary 40 give 90 for every box, and the
                ' container is 92 wide and as tall as the sum of the three heights plus 2.
                If myCustomAuxiliaryTextPosition = 0 Then
                    If bool_title Then
                        total_control_width = MaxOfSingle(LeftBox.Width, ValueBox.Width)
                        total_control_width = MaxOfSingle(total_control_width, MidBox.Width)
                    Else
                        total_control_width = MidBox.Width
                        total_control_width = CInt(MaxOfSingle(total_control_width, ValueBox.Width))
                    End If


                    If bool_title Then
                        If LeftBox.Width <> total_control_width Then LeftBox.Width = total_control_width
                    End If
                    If MidBox.Width <> total_control_width Then MidBox.Width = total_control_width
                    ValueBox.X = 0
                    ValueBox.Y = MidBox.Y + MidBox.Height
                    ValueBox.Width = total_control_width
                    If bool_auxiliary_text Then
                        ValueBox.Width = total_control_width
                    Else
                        ValueBox.Width = 0
                        ValueBox.Height = 0
                    End If
                    PhChartOnSinottico.ControlWidth = total_control_width + 2
                    PhChartOnSinottico.ControlHeight = LeftBox.Y + LeftBox.Height + MidBox.Height + ValueBox.Height + 2

                    '28/05/08
                    If bool_title Then
                        PhChartOnSinottico.MyTitleLeft = LeftBox.X
                        PhChartOnSinottico.MyTitleTop = LeftBox.Y
                        PhChartOnSinottico.MyTitleWidth = LeftBox.Width
                        PhChartOnSinottico.MyTitleHeight = LeftBox.Height
                        PhChartOnSinottico.MyTitleVisible(True)
                    Else
                        PhChartOnSinottico.MyTitleVisible(False)
                    End If

                    ' A plain value takes MidBox exactly. A command is only moved, centred
                    ' horizontally: MidBox.X 0, width 121 and command width 80 give 60.5 - 40 =
                    ' 20.5, which CInt rounds to even, 20.
                    If CType(value_control, IDisplayControl).ControlTop <> (MidBox.Y) Then CType(value_control, IDisplayControl).ControlTop = MidBox.Y
                    If Not changed_box_value Then
                        If CType(value_control, IDisplayControl).ControlLeft <> (MidBox.X) Then CType(value_control, IDisplayControl).ControlLeft = MidBox.X
                        If CType(value_control, IDisplayControl).ControlWidth <> (MidBox.Width) Then CType(value_control, IDisplayControl).ControlWidth = MidBox.Width
                        If CType(value_control, IDisplayControl).ControlHeight <> (MidBox.Height) Then CType(value_control, IDisplayControl).ControlHeight = MidBox.Height
                    Else
                        If CType(value_control, IDisplayControl).ControlLeft <> MidBox.X + MidBox.Width / 2& - CType(value_control, IDisplayControl).ControlWidth / 2& Then
                            CType(value_control, IDisplayControl).ControlLeft = CInt(MidBox.X + MidBox.Width / 2& - CType(value_control, IDisplayControl).ControlWidth / 2&)
                        End If
                    End If
                    If Not value_control.Visible Then value_control.Visible = True

                    If bool_auxiliary_text Then
                        PhChartOnSinottico.MyAuxiliaryTextLeft(ValueBox.X)
                        PhChartOnSinottico.MyAuxiliaryTextTop(ValueBox.Y)
                        PhChartOnSinottico.MyAuxiliaryTextWidth = ValueBox.Width
                        PhChartOnSinottico.MyAuxiliaryTextHeight(ValueBox.Height)
                        PhChartOnSinottico.MyAuxiliaryTextVisible(True)
                    Else
                        PhChartOnSinottico.MyAuxiliaryTextVisible(False)
                    End If

                Else
                    ' Here the value and auxiliary text share the row under the title. The row is
                    ' as wide as the title or as value plus auxiliary, whichever is larger, and
                    ' any extra width goes to the value. For example, title 150, value 80 and
                    ' auxiliary 30 give a row of 150, a value width of 120 and the auxiliary text
                    ' at X 120.
                    Dim total_row_width As Single
                    If bool_title Then
                        total_row_width = CInt(MaxOfSingle(LeftBox.Width, MidBox.Width + ValueBox.Width))
                        If LeftBox.Width <> total_row_width Then LeftBox.Width = total_row_width
                    Else
                        total_row_width = MidBox.Width + ValueBox.Width
                    End If
                    If MidBox.Width <> total_row_width - ValueBox.Width Then MidBox.Width = total_row_width - ValueBox.Width
                    If bool_auxiliary_text Then
                        ValueBox.X = MidBox.Width
                        ValueBox.Y = MidBox.Y
                        ' The auxiliary text takes the value's row height, so the container height
                        ' adds only the title and value rows.
                        ValueBox.Height = MidBox.Height
                    Else
                        ValueBox.Width = 0
                        ValueBox.Height = 0
                    End If
                    PhChartOnSinottico.ControlWidth = total_row_width + 2
                    PhChartOnSinottico.ControlHeight = LeftBox.Y + LeftBox.Height + MidBox.Height + 2

                    If bool_title Then
                        PhChartOnSinottico.MyTitleLeft = LeftBox.X
                        PhChartOnSinottico.MyTitleTop = LeftBox.Y
                        PhChartOnSinottico.MyTitleWidth = LeftBox.Width
                        PhChartOnSinottico.MyTitleHeight = LeftBox.Height
                        PhChartOnSinottico.MyTitleVisible(True)
                    Else
                        PhChartOnSinottico.MyTitleVisible(False)
                    End If

                    If CType(value_control, IDisplayControl).ControlTop <> (MidBox.Y) Then CType(value_control, IDisplayControl).ControlTop = MidBox.Y
                    If Not changed_box_value Then
                        If CType(value_control, IDisplayControl).ControlLeft <> (MidBox.X) Then CType(value_control, IDisplayControl).ControlLeft = MidBox.X
                        If CType(value_control, IDisplayControl).ControlWidth <> (MidBox.Width) Then CType(value_control, IDisplayControl).ControlWidth = MidBox.Width
                        If CType(value_control, IDisplayControl).ControlHeight <> (MidBox.Height) Then CType(value_control, IDisplayControl).ControlHeight = MidBox.Height
                    Else
                        If CType(value_control, IDisplayControl).ControlLeft <> MidBox.X + MidBox.Width / 2& - CType(value_control, IDisplayControl).ControlWidth / 2& Then
                            CType(value_control, IDisplayControl).ControlLeft = CInt(MidBox.X + MidBox.Width / 2& - CType(value_control, IDisplayControl).ControlWidth / 2&)
                        End If
                    End If
                    If Not value_control.Visible Then value_control.Visible = True

                    If bool_auxiliary_text Then
                        PhChartOnSinottico.MyAuxiliaryTextLeft(ValueBox.X)
                        PhChartOnSinottico.MyAuxiliaryTextTop(ValueBox.Y)
                        PhChartOnSinottico.MyAuxiliaryTextWidth = ValueBox.Width
                        PhChartOnSinottico.MyAuxiliaryTextHeight(ValueBox.Height)
                        PhChartOnSinottico.MyAuxiliaryTextVisible(True)
                    Else
                        PhChartOnSinottico.MyAuxiliaryTextVisible(False)
                    End If
                End If

            Else

                ' A non-zero title position puts the title at the left, and the value starts at
                ' the title's width on the same top line. With no title, LeftBox was zeroed just
                ' above, so the value starts at 0.
                LeftBox.X = 0
                LeftBox.Y = 0
                If Not bool_title Then
                    LeftBox.Width = 0
                    LeftBox.Height = 0
                End If
                MidBox.X = LeftBox.Width
                MidBox.Y = 0
                ' With the auxiliary text below the value, both get the wider of their two widths.
                ' The container width therefore adds only the title and value, and the height adds
                ' the value and auxiliary heights.
                If myCustomAuxiliaryTextPosition = 0 Then
                    ValueBox.Y = MidBox.Y + MidBox.Height
                    ValueBox.X = MidBox.X
                    If bool_auxiliary_text Then
                        Dim max_height As Single = MaxOfSingle(ValueBox.Width, MidBox.Width)
                        If ValueBox.Width <> max_height Then ValueBox.Width = max_height
                        If MidBox.Width <> max_height Then MidBox.Width = max_height
                    Else
                        ValueBox.Width = 0
                        ValueBox.Height = 0
                    End If

                    PhChartOnSinottico.ControlWidth = LeftBox.Width + MidBox.Width + 2
                    PhChartOnSinottico.ControlHeight = MidBox.Y + MidBox.Height + ValueBox.Height + 2


                    If bool_title Then
                        PhChartOnSinottico.MyTitleLeft = LeftBox.X
                        PhChartOnSinottico.MyTitleTop = LeftBox.Y
                        PhChartOnSinottico.MyTitleWidth = LeftBox.Width
                        PhChartOnSinottico.MyTitleHeight = LeftBox.Height
                        PhChartOnSinottico.MyTitleVisible(True)
                    Else
                        PhChartOnSinottico.MyTitleVisible(False)
                    End If
                    If CType(value_control, IDisplayControl).ControlTop <> (MidBox.Y) Then CType(value_control, IDisplayControl).ControlTop = MidBox.Y
                    If Not changed_box_value Then
                        If CType(value_control, IDisplayControl).ControlLeft <> (MidBox.X) Then CType(value_control, IDisplayControl).ControlLeft = MidBox.X
                        If CType(value_control, IDisplayControl).ControlWidth <> (MidBox.Width) Then CType(value_control, IDisplayControl).ControlWidth = MidBox.Width
                        If CType(value_control, IDisplayControl).ControlHeight <> (MidBox.Height) Then CType(value_control, IDisplayControl).ControlHeight = MidBox.Height
                    Else
                        If CType(value_control, IDisplayControl).ControlLeft <> MidBox.X + MidBox.Width / 2& - CType(value_control, IDisplayControl).ControlWidth / 2& Then
                            CType(value_control, IDisplayControl).ControlLeft = CInt(MidBox.X + MidBox.Width / 2& - CType(value_control, IDisplayControl).ControlWidth / 2&)
                        End If
                    End If
                    If Not value_control.Visible Then value_control.Visible = True

                    If bool_auxiliary_text Then
                        PhChartOnSinottico.MyAuxiliaryTextLeft(ValueBox.X)
                        PhChartOnSinottico.MyAuxiliaryTextTop(ValueBox.Y)
                        PhChartOnSinottico.MyAuxiliaryTextWidth = ValueBox.Width
                        PhChartOnSinottico.MyAuxiliaryTextHeight(ValueBox.Height)
                        PhChartOnSinottico.MyAuxiliaryTextVisible(True)
                    Else
                        PhChartOnSinottico.MyAuxiliaryTextVisible(False)
                    End If

                Else
                    ' Everything sits in one row: title, value, then auxiliary text. The width is
                    ' the sum of the three plus 2, and the height follows the value box only.
                    ValueBox.Y = 0
                    ValueBox.X = MidBox.X + MidBox.Width
                    If Not bool_auxiliary_text Then
                        ValueBox.Width = 0
                        ValueBox.Height = 0
                    End If

                    PhChartOnSinottico.ControlWidth = LeftBox.Width + MidBox.Width + ValueBox.Width + 2
                    PhChartOnSinottico.ControlHeight = MidBox.Y + MidBox.Height + 2

                    If bool_title Then
                        PhChartOnSinottico.MyTitleLeft = LeftBox.X
                        PhChartOnSinottico.MyTitleTop = LeftBox.Y
                        PhChartOnSinottico.MyTitleWidth = LeftBox.Width
                        PhChartOnSinottico.MyTitleHeight = LeftBox.Height
                        PhChartOnSinottico.MyTitleVisible(True)
                    Else
                        PhChartOnSinottico.MyTitleVisible(False)
                    End If
                    If CType(value_control, IDisplayControl).ControlTop <> (MidBox.Y) Then CType(value_control, IDisplayControl).ControlTop = MidBox.Y
                    If Not changed_box_value Then
                        If CType(value_control, IDisplayControl).ControlLeft <> (MidBox.X) Then CType(value_control, IDisplayControl).ControlLeft = MidBox.X
                        If CType(value_control, IDisplayControl).ControlWidth <> (MidBox.Width) Then CType(value_control, IDisplayControl).ControlWidth = MidBox.Width
                        If CType(value_control, IDisplayControl).ControlHeight <> (MidBox.Height) Then CType(value_control, IDisplayControl).ControlHeight = MidBox.Height
                    Else
                        If CType(value_control, IDisplayControl).ControlLeft <> CInt(MidBox.X + MidBox.Width / 2& - CType(value_control, IDisplayControl).ControlWidth / 2&) Then
                            CType(value_control, IDisplayControl).ControlLeft = CInt(MidBox.X + MidBox.Width / 2& - CType(value_control, IDisplayControl).ControlWidth / 2&)
                        End If
                    End If
                    If Not value_control.Visible Then value_control.Visible = True

                    If bool_auxiliary_text Then
                        PhChartOnSinottico.MyAuxiliaryTextLeft(ValueBox.X)
                        PhChartOnSinottico.MyAuxiliaryTextTop(ValueBox.Y)
                        PhChartOnSinottico.MyAuxiliaryTextWidth = ValueBox.Width
                        PhChartOnSinottico.MyAuxiliaryTextHeight(ValueBox.Height)
                        PhChartOnSinottico.MyAuxiliaryTextVisible(True)
                    Else
                        PhChartOnSinottico.MyAuxiliaryTextVisible(False)
                    End If
                End If
            End If
            ' The final widths are converted back to stored units by undoing the padding added
            ' when they were read: titlePadding for the title, 0 for the auxiliary text and 2 for
            ' the value. A later call therefore rebuilds the same widths; for example, a title
            ' width of 84 with padding 4 and 15 rows stores 1200.
            ctrlWin.LarghezzaTesto1 = (PhChartOnSinottico.MyTitleWidth - titlePadding) * MdiController.DefaultPageRows
            ctrlWin.LarghezzaTesto2 = (PhChartOnSinottico.MyAuxiliaryTextWidth - 0&) * MdiController.DefaultPageRows
            ctrlWin.LarghezzaTestoV = (PhChartOnSinottico.MyValueWidth - 2&) * MdiController.DefaultPageRows

            If PhChartOnSinottico.Anchor <> (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Then
                PhChartOnSinottico.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
            End If

			If PhChartOnSinottico.comando_image_index <> 255 Then PhChartOnSinottico.comando_image_index = 255
			If Not PhChartOnSinottico.Visible Then PhChartOnSinottico.Visible = True
		End If

    End Sub


	''' <summary>
	''' Lays out a control that shows only a centred title. paddingX is added to the measured width,
	''' paddingY to the height, and minWidth is applied only on Chart windows. Afterwards the
	''' description is cleared and, unless the type is CTRL_TIPO_TESTO, ConfigureNonBitControl runs.
	''' </summary>
	Private Sub LayoutTitleOnly(ByVal ctrlWin As VallaLin.CtrlWinClass, ByVal paddingX As Single, ByVal paddingY As Single, ByVal minWidth As Single)
        Dim RiferimentoInceso As Boolean = False
        Dim EsternoInceso As Controllo_tipo_misura = GetMeasureControl(ctrlWin.MyKeyInCollection, RiferimentoInceso)

        If GetChildKind() = CalibrationWindowLoader.WindowResult.Chart Then
            EsternoInceso.SizeRatio = 1
        Else
            EsternoInceso.SizeRatio = DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio
        End If

        ' The raw CustomTitle is used here, without BuildLabelText.
        EsternoInceso.MyTitle.Text = ctrlWin.CustomTitle
        EsternoInceso.MyTitle.TextAlign = System.Windows.Forms.HorizontalAlignment.Center


        Dim h As Single = 0
        Dim w As Single = 0
        Dim diff As Single
        ' A stored width is used only on Synoptic windows and is divided back without adding
        ' paddingX. This matches the write-back below, which also stores the width without
        ' removing padding; for example, 1500 with 15 rows gives 100.
        If ctrlWin.LarghezzaTesto1 > 0 And GetChildKind() = CalibrationWindowLoader.WindowResult.Synoptic Then
            EsternoInceso.MyTitleWidth = ctrlWin.LarghezzaTesto1 / MdiController.DefaultPageRows
            MeasureTextSize(ctrlWin.ControlFont, ctrlWin.CustomTitle, w, h)
            EsternoInceso.MyTitleHeight = h + paddingY
        Else
            MeasureTextSize(ctrlWin.ControlFont, ctrlWin.CustomTitle, w, h)
            EsternoInceso.MyTitleWidth = w + paddingX
            EsternoInceso.MyTitleHeight = h + paddingY
        End If
        ' The container is 2 wider and 2 taller than the title, which sits at its top-left corner.
        EsternoInceso.ControlWidth = EsternoInceso.MyTitleWidth + 2
        EsternoInceso.ControlHeight = EsternoInceso.MyTitleHeight + 2
        EsternoInceso.MyTitleLeft = 0
        EsternoInceso.MyTitleTop = 0
        If Not EsternoInceso.MyTitle.Visible Then EsternoInceso.MyTitle.Visible = True
        If GetChildKind() = CalibrationWindowLoader.WindowResult.Chart Then
            ' A Chart title narrower than minWidth is widened together with its container by the
            ' same difference. For example, ControlWidth 62 and minWidth 100 add 38 to both,
            ' keeping the 2-unit margin.
            If EsternoInceso.ControlWidth < minWidth Then
                diff = minWidth - EsternoInceso.ControlWidth
                EsternoInceso.MyTitleWidth += diff
                EsternoInceso.ControlWidth += diff
            End If
            EsternoInceso.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
        Else
            ' Only non-Chart windows store the title width back, so a Chart minimum never becomes
            ' a stored width.
            ctrlWin.LarghezzaTesto1 = EsternoInceso.MyTitleWidth * MdiController.DefaultPageRows
            EsternoInceso.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
        End If
        ctrlWin.CustomDescription = ""

        ' CTRL_TIPO_TESTO controls get no further configuration; every other type goes through
        ' ConfigureNonBitControl.
        Select Case ctrlWin.tipo
            Case CtrlTypeEnum.CTRL_TIPO_TESTO ' TIPO_BIT
            Case Else
                ConfigureNonBitControl(ctrlWin)
        End Select
        If Not EsternoInceso.Visible Then EsternoInceso.Visible = True

    End Sub

End Class
End Namespace
