' Copies the values a user edits in this form's property grids (GeneralGrid, ScalingGrid, BitGrid,
' _gaugeGrid and CalibrationGrid) back into the display window currently selected through
' DisplayWindowManager. One dispatcher picks a block from the window's tipo. Each block runs its
' Verifica_ helpers and then reads the type-specific rows directly. Bad input is defaulted or
' clamped, and the corrected text is written back into the cell. Most properties are compared
' before they are assigned, so _modified is raised only on a real change, but the Bool and
' campo_dump_eeprom blocks set it unconditionally. The _isGridLoaded field brackets the whole
' pass, so a call that arrives while a pass is running returns without doing anything.
Imports System.Math
Imports System.ComponentModel
Imports GallaNor
Imports ECTBaseClassLibrary.ULONG_EQUIPAGGIATO
Imports ECTBaseClassLibrary.STRINGS_AC
Imports ECTCommLibrary.CtrlWinClass
Imports ECTDbClassLibrary
Imports IxneLor
Imports LandaVik.StringModule
Imports ECTCommLibrary.CommProtocolClassModule
Imports ECTCommLibrary.DTBClassModule
Imports LandaVik.MathModule
Imports LandaVik.Log2FileClsModule
Imports DisplayControl
Imports AppState
Imports App.Devices

Namespace MelriZa
Partial Public Class FrmProperties
  Inherits DevComponents.DotNetBar.Metro.MetroForm

  ''' <summary>
  ''' The window edited is always DisplayWindowManager.CurrentWindow. The finestra argument is only
  ''' an index into DisplayState.DisplayForms, used to read that form's EditMode() and passed on to
  ''' VerificaIndirizzoMemAddressinFaseDiModifca. The method works in place on the grids and the
  ''' window, and afterwards _modified is True if anything stored differed from what the window
  ''' held.
  ''' </summary>
  Public Sub Aggiorna_ControdaModificare_Da_Interfaccia_Properties(ByVal finestra As Integer)
    ' Without a selected window there is nothing to write into, and every branch below
    ' dereferences CurrentWindow.
    If DisplayWindowManager.CurrentWindow Is Nothing Then Exit Sub
    ' Nor while the page is being filled (a grid's events then fire on the half-filled page).
    If DisplayWindowManager.DisplayBusy Then Exit Sub
    ' This is a re-entrancy guard. Assigning a cell's Value, which happens several times below
    ' when clamped values are written back, raises the DataGridView change events. If their
    ' handlers call back here, the nested call returns at once instead of reading a half-updated
    ' grid. The flag is cleared again at the end of the method.
    If _isGridLoaded Then Exit Sub
    _isGridLoaded = True
    Dim datfont As New Font(Control.DefaultFont.Name, GetCustomFontSize(DisplayState.ScaleFactor), FontStyle.Bold)
    ' The block is chosen by the kind of control the window shows. A tipo that matches no Case
    ' does nothing here and only reaches the column refresh at the end.
    Select Case DisplayWindowManager.CurrentWindow.tipo
      Case DISPLAY_STRUCT_ID.litestringa

        ' Plain text windows carry only title, font and value colors. None of the scaling, command
        ' or slider rows is read for them.
        Verifica_CustomTitle()
        Verifica_CustomFont()

        Verifica_ValueForeColor()
        Verifica_ValueBackColor()

      ' Numeric windows run the fullest sequence: general rows in edit mode, then font, positions,
      ' colors, bit sequence, scaling pairs, format, unit, command rows and slider rows, and
      ' finally the visibility adjustments.
      Case DISPLAY_STRUCT_ID.Scalar_NUM

        Verifica_Dtb()

        ' Channel, alignment, title and description are taken from GeneralGrid only when the
        ' owning form reports EditMode() = 1; otherwise those rows are left out of the update.
        ' Each ValueDifference call sits directly after a Verifica_ call and is given two row
        ' indices of the same grid, the higher one first.
        If DisplayState.DisplayForms(finestra).EditMode() = 1 Then
          Verifica_Channel()
          Verifica_AlignDb()
          Verifica_CustomTitle()
          ValueDifference(GeneralGrid, 8, 7)
          Verifica_CustomDescription()
          ValueDifference(GeneralGrid, 10, 9)
        End If

        ' Font, positions and colors come after the edit-mode block and run in every mode.
        Verifica_CustomFont()

        Verifica_CustomTitlePosition()
        Verifica_CustomAuxiliaryTextPosition()


        Verifica_ValueForeColor()
        Verifica_ValueBackColor()
        Verifica_TitleForeColor()
        Verifica_TitleBackColor()

        Verifica_CustomBitSequence()

        Verifica_CustomGain1()
        ValueDifference(ScalingGrid, 2, 1) 'twinning tra G1 range max e min

        Verifica_CustomGain2()
        ValueDifference(ScalingGrid, 6, 5) 'twinning tra G2 range max e min

        Verifica_CustomOffset1()
        ValueDifference(ScalingGrid, 4, 3) 'twinning tra Off1 range max e min

        Verifica_CustomOffset2()
        ValueDifference(ScalingGrid, 8, 7) 'twinning tra off2 range max e min


        ' The window's tipo is passed in. Its return value is discarded here and used only in the
        ' Bool block. Conversion type is the one scaling pair handled by ComboDifference instead
        ' of ValueDifference, on ScalingGrid rows 10 and 9.
        Verifica_CustomConversionType(DisplayWindowManager.CurrentWindow.tipo)
        ComboDifference(ScalingGrid, 10, 9)
        Verifica_CustomFormat()
        ValueDifference(ScalingGrid, 12, 11)
        Verifica_CustomUnit()
        ValueDifference(ScalingGrid, 14, 13)

        Verifica_UnitEnable()

        ' The command rows are handled in a fixed order, from enable through value ON/OFF, image
        ' type, shortcut and size to hue.
        Verifica_CommandEnable()
        Verifica_CommandValue_ON()
        Verifica_CommandValue_OFF()
        Verifica_CommandImage_type()
        Verifica_CommandShortCut()
        Verifica_CommandSize()
        Verifica_CommandHue()

        ' The slider rows follow the same pattern: the management switch first, then enable,
        ' manual disabling, maximum change percentage and immediate application.
        Verifica_SliderCustomManagement()
        Verifica_CustomSliderEnabled()
        Verifica_CustomSliderManualDisabling()
        Verifica_CustomSliderMaxChangePerc()
        Verifica_CustomSliderChangeImmediatelyApplied()


        ' The visibility calls come only after every value of this block has been handled, so they
        ' run against the settings just stored.
        UpdateRowVisibility()

        'aggiorna la visibilita dei parametri di scalatura in funzione che si considera la bit sequence oppure no
        VisibilityParametriScalaturaInFunzioneDellaBitSequence()

        ' This call is specific to the numeric, LED, strip chart and Histo1D blocks; the Bool
        ' block does not make it.
        RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()

        'regola visibility dei campi custom sliders
        RegolaVisibilityCampiCustomSliderInBaseAAbilitazioneGestionePersonalizzata()

      ' Bool windows use the same helpers as numeric ones but without the edit-mode GeneralGrid
      ' block and without any ValueDifference or ComboDifference pairing. They also keep the
      ' conversion index returned by Verifica_CustomConversionType.
      Case DISPLAY_STRUCT_ID.Bool
        Verifica_Dtb()

        ' linkaggius holds the conversion index returned for this window. Only the four date
        ' conversions tested below act on it.
        Dim linkaggius As Integer = Verifica_CustomConversionType(DisplayWindowManager.CurrentWindow.tipo)


        VerificaAddressMem() 'verifica l'address mem della variabile

        If DisplayWindowManager.RowFlags(12) = False Then 'cio mi serve per verificare che non sto agendo sul combo
          ' For any of the four date conversions, CustomFormat is regenerated with
          ' DeterminaFormatDefault and echoed into ScalingGrid row 12. All four cases run
          ' identical code. The byte count passed is the larger of the window's CustomSize and
          ' DtbNByte, capped at 8: CustomSize 4 with DtbNByte 2 gives 4, and CustomSize 2 with
          ' DtbNByte 16 gives 8. Verifica_CustomFormat runs later in this block, with row 12
          ' already holding the regenerated text.
          Select Case linkaggius

            Case CNV_APPO_IDX.CNV_APPO_IDX_formatto_data_nella_forma_gg_mm_aaa
              DisplayWindowManager.CurrentWindow.CustomFormat = DeterminaFormatDefault(DisplayWindowManager.CurrentWindow.DtbELFVarType, DisplayWindowManager.CurrentWindow.RepresentationAndControlType, MinOfInt(MaxOfInt(DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), DisplayWindowManager.CurrentWindow.DtbNByte), 8))
              ScalingGrid.Rows(12).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.CustomFormat
            Case CNV_APPO_IDX.CNV_APPO_IDX_formatto_data_nella_forma_gg_mm_aaaa
              DisplayWindowManager.CurrentWindow.CustomFormat = DeterminaFormatDefault(DisplayWindowManager.CurrentWindow.DtbELFVarType, DisplayWindowManager.CurrentWindow.RepresentationAndControlType, MinOfInt(MaxOfInt(DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), DisplayWindowManager.CurrentWindow.DtbNByte), 8))
              ScalingGrid.Rows(12).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.CustomFormat
            Case CNV_APPO_IDX.CNV_APPO_IDX_formatto_data_nella_forma_mm_gg_aaa
              DisplayWindowManager.CurrentWindow.CustomFormat = DeterminaFormatDefault(DisplayWindowManager.CurrentWindow.DtbELFVarType, DisplayWindowManager.CurrentWindow.RepresentationAndControlType, MinOfInt(MaxOfInt(DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), DisplayWindowManager.CurrentWindow.DtbNByte), 8))
              ScalingGrid.Rows(12).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.CustomFormat
            Case CNV_APPO_IDX.CNV_APPO_IDX_formatto_data_nella_forma_mm_gg_aaaa
              DisplayWindowManager.CurrentWindow.CustomFormat = DeterminaFormatDefault(DisplayWindowManager.CurrentWindow.DtbELFVarType, DisplayWindowManager.CurrentWindow.RepresentationAndControlType, MinOfInt(MaxOfInt(DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown), DisplayWindowManager.CurrentWindow.DtbNByte), 8))
              ScalingGrid.Rows(12).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.CustomFormat
          End Select
        End If

        Verifica_CustomFont()

        Verifica_CustomTitlePosition()
        Verifica_CustomAuxiliaryTextPosition()


        Verifica_ValueForeColor()
        Verifica_ValueBackColor()
        Verifica_TitleForeColor()
        Verifica_TitleBackColor()

        Verifica_CustomBitSequence()

        Verifica_CustomGain1()
        Verifica_CustomGain2()
        Verifica_CustomOffset1()
        Verifica_CustomOffset2()
        Verifica_CustomFormat()
        Verifica_CustomUnit()
        Verifica_UnitEnable()

        ' This is called after the value helpers, with the same finestra index that picked the
        ' edit mode.
        VerificaIndirizzoMemAddressinFaseDiModifca(finestra)

        Verifica_CommandEnable()
        Verifica_CommandValue_ON()
        Verifica_CommandValue_OFF()
        Verifica_CommandImage_type()
        Verifica_CommandShortCut()
        Verifica_CommandSize()
        Verifica_CommandHue()

        Verifica_SliderCustomManagement()
        Verifica_CustomSliderEnabled()
        Verifica_CustomSliderManualDisabling()
        Verifica_CustomSliderMaxChangePerc()
        Verifica_CustomSliderChangeImmediatelyApplied()


        UpdateRowVisibility()

        'aggiorna la visibilita dei parametri di scalatura in funzione che si considera la bit sequence oppure no
        VisibilityParametriScalaturaInFunzioneDellaBitSequence()

        'regola visibility dei campi custom sliders
        RegolaVisibilityCampiCustomSliderInBaseAAbilitazioneGestionePersonalizzata()

        ' Once the settings are applied, the cached device value and the three text widths are
        ' zeroed and _modified is set without any comparison. A pass through this block therefore
        ' always counts as a change, even when no cell differed.
        DisplayWindowManager.CurrentWindow.Valore_ULONG_DaDevice = 0
        DisplayWindowManager.CurrentWindow.LarghezzaTesto1 = 0
        DisplayWindowManager.CurrentWindow.LarghezzaTesto2 = 0
        DisplayWindowManager.CurrentWindow.LarghezzaTestoV = 0
        _modified = True

      ' EEPROM dump windows call VerificaAddressMemDump instead of VerificaAddressMem and have no
      ' scaling, command or slider rows.
      Case DISPLAY_STRUCT_ID.campo_dump_eeprom

        Verifica_Dtb()

        VerificaAddressMemDump() 'verifica l'address mem della variabile

        Verifica_CustomFont()
        Verifica_CustomTitlePosition()
        Verifica_CustomAuxiliaryTextPosition()

        Verifica_ValueForeColor()
        Verifica_ValueBackColor()
        Verifica_TitleForeColor()
        Verifica_TitleBackColor()

        VerificaIndirizzoMemAddressinFaseDiModifca(finestra)

        ' Both hex strings and the text widths are cleared, again with an unconditional _modified,
        ' so the window drops whatever hex text it held.
        DisplayWindowManager.CurrentWindow.DatoHex_Originale = ""
        DisplayWindowManager.CurrentWindow.DatoHex_Interpretato = ""
        DisplayWindowManager.CurrentWindow.LarghezzaTesto1 = 0
        DisplayWindowManager.CurrentWindow.LarghezzaTesto2 = 0
        DisplayWindowManager.CurrentWindow.LarghezzaTestoV = 0
        _modified = True

      Case DISPLAY_STRUCT_ID.led
        ' vvv is declared at block scope and starts at 0. It keeps that value whenever the color
        ' lookup below finds no match.
        Dim vvv As Integer
        Verifica_Dtb()

        Verifica_CustomFont()

        Verifica_TitleForeColor()
        Verifica_TitleBackColor()


        If DisplayState.DisplayForms(finestra).EditMode() = 1 Then

          Verifica_Channel()
          Verifica_AlignDb()
          Verifica_CustomTitle()
          ValueDifference(GeneralGrid, 8, 7)
          Verifica_CustomDescription()
          ValueDifference(GeneralGrid, 10, 9)
        End If

        Verifica_CustomBitSequence()


        Verifica_CustomGain1()
        ValueDifference(ScalingGrid, 2, 1) 'twinning tra G1 range max e min

        Verifica_CustomGain2()
        ValueDifference(ScalingGrid, 6, 5) 'twinning tra G2 range max e min

        Verifica_CustomOffset1()
        ValueDifference(ScalingGrid, 4, 3) 'twinning tra Off1 range max e min

        Verifica_CustomOffset2()
        ValueDifference(ScalingGrid, 8, 7) 'twinning tra off2 range max e min

        Verifica_CustomConversionType(DisplayWindowManager.CurrentWindow.tipo)
        ComboDifference(ScalingGrid, 10, 9)
        Verifica_CustomUnit()
        ValueDifference(ScalingGrid, 14, 13)

        Verifica_UnitEnable()

        ' Each BitGrid section below runs only when its DisplayWindowManager.CellFlags entry is
        ' False. CellFlags(8) gates the size and CellFlags(0) the color. CellFlags(1) gates the
        ' whole comparison-mode section, which covers rows 1 to 7.
        If Not DisplayWindowManager.CellFlags(8) Then
          Dim NumberSize As Integer
          ' Non-numeric text makes CInt throw, so the size falls back to 27 and the cell is
          ' rewritten. The value is then clamped to 15..300, again rewriting the cell. For
          ' example, "10" becomes 15, "450" becomes 300 and "abc" becomes 27. CInt rounds half to
          ' even, so "20.5" gives 20.
          Try
            NumberSize = CInt(BitGrid.Rows(8).Cells(_valueColumnIndex).Value)
          Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
            NumberSize = 27
            BitGrid.Rows(8).Cells(_valueColumnIndex).Value = NumberSize.ToString()
          End Try
          If NumberSize < 15 Then
            NumberSize = 15
            BitGrid.Rows(8).Cells(_valueColumnIndex).Value = NumberSize.ToString()
          End If
          If NumberSize > 300 Then
            NumberSize = 300
            BitGrid.Rows(8).Cells(_valueColumnIndex).Value = NumberSize.ToString()
          End If

          ' The same property, LedOrGaugeOrCustomControlSize, is stored for strip charts from
          ' _gaugeGrid row 3, but there the range is 130..500.
          If DisplayWindowManager.CurrentWindow.LedOrGaugeOrCustomControlSize <> NumberSize Then
            DisplayWindowManager.CurrentWindow.LedOrGaugeOrCustomControlSize = NumberSize
            _modified = True
          End If
        End If

        If Not DisplayWindowManager.CellFlags(0) Then
          Dim iii As Integer
          ' The color is found by the position of the selected item in the row 0 combo, not by its
          ' text. Position 0 gives LED_COLOR_RED and so on up to position 5, LED_COLOR_AZURE. If
          ' nothing matches, or the match is at a position above 5, vvv stays 0 and that 0 is
          ' still compared and stored.
          For iii = 0 To ((CType(BitGrid.Rows(0).Cells(_valueColumnIndex), DataGridViewComboBoxCell)).Items.Count - 1)
            If CStr(BitGrid.Rows(0).Cells(_valueColumnIndex).Value) = (CType(BitGrid.Rows(0).Cells(_valueColumnIndex), DataGridViewComboBoxCell)).Items(iii).ToString Then
              Select Case iii
                Case 0
                  vvv = LED_COLOR_IDX.LED_COLOR_RED
                Case 1
                  vvv = LED_COLOR_IDX.LED_COLOR_GREEN
                Case 2
                  vvv = LED_COLOR_IDX.LED_COLOR_BLUE
                Case 3
                  vvv = LED_COLOR_IDX.LED_COLOR_YELLOW
                Case 4
                  vvv = LED_COLOR_IDX.LED_COLOR_VIOLET
                Case 5
                  vvv = LED_COLOR_IDX.LED_COLOR_AZURE
              End Select
            End If
          Next
          If DisplayWindowManager.CurrentWindow.LedColorID <> vvv Then
            DisplayWindowManager.CurrentWindow.LedColorID = vvv
            _modified = True
          End If
        End If

        If Not DisplayWindowManager.CellFlags(1) Then


          Dim LedLimMaxInfRange As Double
          ' Every row is read up front, whatever comparison mode is selected. Val returns 0 for
          ' empty or non-numeric text and stops at the first invalid character, so "12abc" gives
          ' 12. Rows 4 and 6 go through CType to Boolean, which gives False for an empty cell and
          ' throws on text that cannot convert.
          LedLimMaxInfRange = Val(BitGrid.Rows(3).Cells(_valueColumnIndex).Value)

          Dim LedLimMinSupRange As Double
          LedLimMinSupRange = Val(BitGrid.Rows(5).Cells(_valueColumnIndex).Value)

          Dim aLowerBound As Boolean
          aLowerBound = CType(BitGrid.Rows(4).Cells(_valueColumnIndex).Value, Boolean)

          Dim aHigherBound As Boolean
          aHigherBound = CType(BitGrid.Rows(6).Cells(_valueColumnIndex).Value, Boolean)

          Dim BitIndex As Integer

          ' Val itself does not throw, but CInt overflows on a number too large for Integer. In
          ' that case the window's current BitIndex is kept. CInt rounds half to even, so "3.6"
          ' gives 4 and "2.5" gives 2.
          Try
            BitIndex = CInt(Val(BitGrid.Rows(7).Cells(_valueColumnIndex).Value))

          Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
            BitIndex = CInt(DisplayWindowManager.CurrentWindow.BitIndex)
          End Try

          ' The row 7 text is replaced by the normalized integer whenever the two differ. "3.6" is
          ' rewritten as "4", while " 5 " is left alone because trimming both sides makes the
          ' texts equal.
          If CStr(BitIndex).Trim() <> Trim(CStr(BitGrid.Rows(7).Cells(_valueColumnIndex).Value)) Then BitGrid.Rows(7).Cells(_valueColumnIndex).Value = CStr(BitIndex).Trim()

          ' UpperCase and LowerCase are simply the row 2 and row 1 texts. LowerCase selects the
          ' comparison mode by its position among the first five row 1 combo items, and destino
          ' stays 0 when it matches none of them.
          Dim UpperCase As String = CStr(BitGrid.Rows(2).Cells(_valueColumnIndex).Value)
          Dim LowerCase As String = CStr(BitGrid.Rows(1).Cells(_valueColumnIndex).Value)
          Dim destino As Integer
          Select Case LowerCase
            Case CType(BitGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(0).ToString
              destino = 0
            Case CType(BitGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(1).ToString
              destino = 1
            Case CType(BitGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(2).ToString
              destino = 2
            Case CType(BitGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(3).ToString
              destino = 3
            Case CType(BitGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(4).ToString
              destino = 4
          End Select


          ' Each mode stores a CustomFormat code and the fields that mode uses, then shows only
          ' the rows it needs. Modes 0 and 1 show the limit rows 3 to 6, mode 2 shows only the
          ' text row 2, and modes 3 and 4 show only the bit row 7.
          Select Case destino
            ' Mode 0 stores row 5 as LedLimMinIng and row 3 as LedLimMaxIng, and mode 1 swaps
            ' them. With row 3 = 10 and row 5 = 20, mode 0 stores Min 20 and Max 10, while mode 1
            ' stores Min 10 and Max 20. Both modes also copy the two Boolean rows.
            Case 0
              If DisplayWindowManager.CurrentWindow.CustomFormat <> "0" Then
                DisplayWindowManager.CurrentWindow.CustomFormat = "0"
                _modified = True
              End If
              If DisplayWindowManager.CurrentWindow.LedLimMinIng <> LedLimMinSupRange Then
                DisplayWindowManager.CurrentWindow.LedLimMinIng = LedLimMinSupRange
                _modified = True
              End If
              If DisplayWindowManager.CurrentWindow.LedLimMaxIng <> LedLimMaxInfRange Then
                DisplayWindowManager.CurrentWindow.LedLimMaxIng = LedLimMaxInfRange
                _modified = True
              End If
              If DisplayWindowManager.CurrentWindow.LowerBound <> aLowerBound Then
                DisplayWindowManager.CurrentWindow.LowerBound = aLowerBound
                _modified = True
              End If
              If DisplayWindowManager.CurrentWindow.UpperBound <> aHigherBound Then
                DisplayWindowManager.CurrentWindow.UpperBound = aHigherBound
                _modified = True
              End If
              BitGrid.Rows(2).Visible = False
              BitGrid.Rows(3).Visible = True
              BitGrid.Rows(5).Visible = True
              BitGrid.Rows(4).Visible = True
              BitGrid.Rows(6).Visible = True
              BitGrid.Rows(7).Visible = False

            Case 1
              If DisplayWindowManager.CurrentWindow.CustomFormat <> "0" Then
                DisplayWindowManager.CurrentWindow.CustomFormat = "0"
                _modified = True
              End If
              If DisplayWindowManager.CurrentWindow.LedLimMinIng <> LedLimMaxInfRange Then
                DisplayWindowManager.CurrentWindow.LedLimMinIng = LedLimMaxInfRange
                _modified = True
              End If
              If DisplayWindowManager.CurrentWindow.LedLimMaxIng <> LedLimMinSupRange Then
                DisplayWindowManager.CurrentWindow.LedLimMaxIng = LedLimMinSupRange
                _modified = True
              End If
              If DisplayWindowManager.CurrentWindow.LowerBound <> aLowerBound Then
                DisplayWindowManager.CurrentWindow.LowerBound = aLowerBound
                _modified = True
              End If
              If DisplayWindowManager.CurrentWindow.UpperBound <> aHigherBound Then
                DisplayWindowManager.CurrentWindow.UpperBound = aHigherBound
                _modified = True
              End If
              BitGrid.Rows(2).Visible = False
              BitGrid.Rows(3).Visible = True
              BitGrid.Rows(5).Visible = True
              BitGrid.Rows(4).Visible = True
              BitGrid.Rows(6).Visible = True
              BitGrid.Rows(7).Visible = False

            ' Mode 2 writes the row 2 text into CustomTitle. Because this runs after the edit-mode
            ' Verifica_CustomTitle call earlier in the LED block, this value is the one the window
            ' ends up with.
            Case 2
              If DisplayWindowManager.CurrentWindow.CustomFormat <> "T" Then
                DisplayWindowManager.CurrentWindow.CustomFormat = "T"
                _modified = True
              End If
              If DisplayWindowManager.CurrentWindow.CustomTitle <> UpperCase Then
                DisplayWindowManager.CurrentWindow.CustomTitle = UpperCase
                _modified = True
              End If
              BitGrid.Rows(2).Visible = True
              BitGrid.Rows(3).Visible = False
              BitGrid.Rows(5).Visible = False
              BitGrid.Rows(4).Visible = False
              BitGrid.Rows(6).Visible = False
              BitGrid.Rows(7).Visible = False


            ' Modes 3 and 4 store the same BitIndex and differ only in the format code, "B1" or
            ' "B0".
            Case 3
              If DisplayWindowManager.CurrentWindow.CustomFormat <> "B1" Then
                DisplayWindowManager.CurrentWindow.CustomFormat = "B1"
                _modified = True
              End If

              If DisplayWindowManager.CurrentWindow.BitIndex <> BitIndex Then
                DisplayWindowManager.CurrentWindow.BitIndex = BitIndex
                _modified = True
              End If

              BitGrid.Rows(2).Visible = False
              BitGrid.Rows(3).Visible = False
              BitGrid.Rows(5).Visible = False
              BitGrid.Rows(4).Visible = False
              BitGrid.Rows(6).Visible = False
              BitGrid.Rows(7).Visible = True

            Case 4
              If DisplayWindowManager.CurrentWindow.CustomFormat <> "B0" Then
                DisplayWindowManager.CurrentWindow.CustomFormat = "B0"
                _modified = True
              End If

              If DisplayWindowManager.CurrentWindow.BitIndex <> BitIndex Then
                DisplayWindowManager.CurrentWindow.BitIndex = BitIndex
                _modified = True
              End If


              BitGrid.Rows(2).Visible = False
              BitGrid.Rows(3).Visible = False
              BitGrid.Rows(5).Visible = False
              BitGrid.Rows(4).Visible = False
              BitGrid.Rows(6).Visible = False
              BitGrid.Rows(7).Visible = True


          End Select

          ' Both calls are made only when CellFlags(1) is False. They come after the mode-specific
          ' row visibility has been set above.
          VerificaAttivazioneCampiLedInBaseAtipoDiconfronto(DisplayWindowManager.CurrentWindow)

          RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()
        End If


      ' Strip chart windows run the numeric scaling sequence but skip the font, position, color,
      ' command and slider helpers, and then read the gauge panel.
      Case DISPLAY_STRUCT_ID.STRIP_CHART
        Verifica_Dtb()

        If DisplayState.DisplayForms(finestra).EditMode() = 1 Then
          Verifica_Channel()
          Verifica_AlignDb()
          Verifica_CustomTitle()
          ValueDifference(GeneralGrid, 8, 7)
          Verifica_CustomDescription()
          ValueDifference(GeneralGrid, 10, 9)
        End If


        Verifica_CustomBitSequence()

        Verifica_CustomGain1()
        ValueDifference(ScalingGrid, 2, 1) 'twinning tra G1 range max e min

        Verifica_CustomGain2()
        ValueDifference(ScalingGrid, 6, 5) 'twinning tra G2 range max e min

        Verifica_CustomOffset1()
        ValueDifference(ScalingGrid, 4, 3) 'twinning tra Off1 range max e min

        Verifica_CustomOffset2()
        ValueDifference(ScalingGrid, 8, 7) 'twinning tra off2 range max e min

        Verifica_CustomConversionType(DisplayWindowManager.CurrentWindow.tipo)
        ComboDifference(ScalingGrid, 10, 9)
        Verifica_CustomFormat()
        ValueDifference(ScalingGrid, 12, 11)
        Verifica_CustomUnit()
        ValueDifference(ScalingGrid, 14, 13)

        Verifica_UnitEnable()

        ' All gauge settings are skipped when _gaugeGrid is Nothing. Inside, each row is gated by
        ' the PanelFlags entry with the same index as the row.
        If Not _gaugeGrid Is Nothing Then  ' If Tab Stripchart is selected

          If Not DisplayWindowManager.PanelFlags(0) Then
            Dim [Type] As String
            Dim tipo As Integer
            ' If reading the cell throws, the first combo item is used and written back. Text that
            ' matches neither of the first two items leaves tipo at 0, which is then compared and
            ' stored.
            Try
              [Type] = CStr(_gaugeGrid.Rows(0).Cells(_valueColumnIndex).Value)
            Catch ex As Exception
              CommonModuleAC.SuperDebugPrint(ex.Message)
              [Type] = (CType(_gaugeGrid.Rows(0).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(0)).ToString
              _gaugeGrid.Rows(0).Cells(_valueColumnIndex).Value = [Type]
            End Try
            If [Type] = (CType(_gaugeGrid.Rows(0).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(0)).ToString Then
              tipo = VallaLin.CtrlWinClass.GaugeTypeEnum.Bar
            ElseIf [Type] = (CType(_gaugeGrid.Rows(0).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(1)).ToString Then
              tipo = VallaLin.CtrlWinClass.GaugeTypeEnum.Needle
            End If


            ' Row 1 is shown only for a Needle gauge. Its value is still read and stored below
            ' whenever PanelFlags(1) is False.
            _gaugeGrid.Rows(1).Visible = (tipo = VallaLin.CtrlWinClass.GaugeTypeEnum.Needle)

            If DisplayWindowManager.CurrentWindow.GaugeType <> tipo Then
              DisplayWindowManager.CurrentWindow.GaugeType = tipo
              _modified = True
            End If

          End If


          If Not DisplayWindowManager.PanelFlags(1) Then
            Dim Ori As String
            Dim Oinit As Integer
            ' Orientation follows the same pattern as the type: item 0 is the fallback, item 0
            ' maps to Horizontal, item 1 maps to Vertical, and anything else gives 0.
            Try
              Ori = CStr(_gaugeGrid.Rows(1).Cells(_valueColumnIndex).Value)
            Catch ex As Exception
              CommonModuleAC.SuperDebugPrint(ex.Message)
              Ori = (CType(_gaugeGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(0)).ToString
              _gaugeGrid.Rows(1).Cells(_valueColumnIndex).Value = Ori
            End Try
            If Ori = (CType(_gaugeGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(0)).ToString Then
              Oinit = VallaLin.CtrlWinClass.GaugeOrientationEnum.Horizontal
            ElseIf Ori = (CType(_gaugeGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(1)).ToString Then
              Oinit = VallaLin.CtrlWinClass.GaugeOrientationEnum.Vertical
            End If
            If DisplayWindowManager.CurrentWindow.GaugeOrientation <> Oinit Then
              DisplayWindowManager.CurrentWindow.GaugeOrientation = Oinit
              _modified = True
            End If
          End If
          If Not DisplayWindowManager.PanelFlags(2) Then
            Dim AllowGaugeUserChange As Boolean
            AllowGaugeUserChange = CType(_gaugeGrid.Rows(2).Cells(_valueColumnIndex).Value, Boolean)
            If DisplayWindowManager.CurrentWindow.Gauge_AllowUserChange <> AllowGaugeUserChange Then
              DisplayWindowManager.CurrentWindow.Gauge_AllowUserChange = AllowGaugeUserChange
              _modified = True
            End If
          End If

          If Not DisplayWindowManager.PanelFlags(3) Then 'validazione scalatura di size dei gauge
            Dim CompoSize As Integer
            ' Unparseable text becomes 300, and the value is then clamped to 130..500. For
            ' example, "90" becomes 130 and "800" becomes 500, and each correction is written back
            ' into the cell.
            Try
              CompoSize = CInt(_gaugeGrid.Rows(3).Cells(_valueColumnIndex).Value)
            Catch ex As Exception
              CommonModuleAC.SuperDebugPrint(ex.Message)
              CompoSize = 300
              _gaugeGrid.Rows(3).Cells(_valueColumnIndex).Value = CompoSize.ToString
            End Try
            If CompoSize < 130 Then
              CompoSize = 130
              _gaugeGrid.Rows(3).Cells(_valueColumnIndex).Value = CompoSize.ToString
            End If
            If CompoSize > 500 Then
              CompoSize = 500
              _gaugeGrid.Rows(3).Cells(_valueColumnIndex).Value = CompoSize.ToString
            End If
            If DisplayWindowManager.CurrentWindow.LedOrGaugeOrCustomControlSize <> CompoSize Then
              DisplayWindowManager.CurrentWindow.LedOrGaugeOrCustomControlSize = CompoSize
              _modified = True
            End If
          End If

          If Not DisplayWindowManager.PanelFlags(7) Then
            Dim divider As Integer
            ' Text that cannot become an Integer, including a number beyond the Integer range,
            ' throws and falls back to 0 rather than to the upper bound. Parseable values are
            ' clamped to 0..10,000,000, so "-5" gives 0 and "50000000" gives 10,000,000.
            Try
              divider = CInt(_gaugeGrid.Rows(7).Cells(_valueColumnIndex).Value)
            Catch ex As Exception
              CommonModuleAC.SuperDebugPrint(ex.Message)
              divider = 0
              _gaugeGrid.Rows(7).Cells(_valueColumnIndex).Value = divider.ToString
            End Try

            If divider < 0 Then
              divider = 0
              _gaugeGrid.Rows(7).Cells(_valueColumnIndex).Value = divider.ToString
            End If

            If divider > 10000000 Then
              divider = 10000000
              _gaugeGrid.Rows(7).Cells(_valueColumnIndex).Value = divider.ToString
            End If
            If DisplayWindowManager.CurrentWindow.GaugeRequestedDivider <> divider Then
              DisplayWindowManager.CurrentWindow.GaugeRequestedDivider = divider
              _modified = True
            End If

          End If

          If Not DisplayWindowManager.PanelFlags(13) Then
            Dim DelayGauge As Double
            Dim bDummy As Boolean
            ' bDummy is reset to False before the parse. The delay is clamped to 0..1 and written
            ' back through NUM_to_STRINGA_decimali_significativi with 2 and ".". For example, 1.5
            ' is stored and shown as 1, and -0.2 as 0.
            Try
              Dim corr As String
              corr = CStr(_gaugeGrid.Rows(13).Cells(_valueColumnIndex).Value)
              bDummy = False
              DelayGauge = ValVirgoleDouble(corr, bDummy)
            Catch ex As Exception
              CommonModuleAC.SuperDebugPrint(ex.Message)
              DelayGauge = 0
              _gaugeGrid.Rows(13).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DelayGauge, 2, ".")
            End Try

            If DelayGauge < 0 Then
              DelayGauge = 0
              _gaugeGrid.Rows(13).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DelayGauge, 2, ".")
            End If
            If DelayGauge > 1 Then
              DelayGauge = 1
              _gaugeGrid.Rows(13).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DelayGauge, 2, ".")
            End If

            If DisplayWindowManager.CurrentWindow.GaugeDelay <> DelayGauge Then
              DisplayWindowManager.CurrentWindow.GaugeDelay = DelayGauge
              _modified = True
            End If
          End If

          ' Row 12 is handled after row 13. It follows the same pattern with bounds 0..10,000,000,
          ' passes 10 instead of 2 when formatting, and stores the result as GaugeMajor.
          If Not DisplayWindowManager.PanelFlags(12) Then
            Dim TimeSlotGauge As Double
            Try
              TimeSlotGauge = ValVirgoleDouble(CStr(_gaugeGrid.Rows(12).Cells(_valueColumnIndex).Value), False)
            Catch ex As Exception
              CommonModuleAC.SuperDebugPrint(ex.Message)
              TimeSlotGauge = 0
              _gaugeGrid.Rows(12).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(TimeSlotGauge, 10, ".")
            End Try

            If TimeSlotGauge < 0 Then
              TimeSlotGauge = 0
              _gaugeGrid.Rows(12).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(TimeSlotGauge, 10, ".")
            End If
            If TimeSlotGauge > 10000000 Then
              TimeSlotGauge = 10000000
              _gaugeGrid.Rows(12).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(TimeSlotGauge, 10, ".")
            End If

            If DisplayWindowManager.CurrentWindow.GaugeMajor <> TimeSlotGauge Then
              DisplayWindowManager.CurrentWindow.GaugeMajor = TimeSlotGauge
              _modified = True
            End If

          End If


          ' The range and custom minimum/maximum helpers run last inside the gauge section, so
          ' they too are skipped when _gaugeGrid is Nothing.
          Verifica_GaugeRedRanges()
          Verifica_GaugeYellowRanges()
          Verifica_GaugeOkRanges()
          Verifica_GaugeCustomMinimumMaximum()


        End If


        ' This call sits outside the gauge check, so it runs for every strip chart window.
        RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()


      ' Histo1D windows combine the scaling helper sequence with the CalibrationGrid rows. Each of
      ' those rows is processed only when EnabledRow reports it enabled.
      Case DISPLAY_STRUCT_ID.Histo1D


        Verifica_Dtb()

        If DisplayState.DisplayForms(finestra).EditMode() = 1 Then
          Verifica_Channel()
          Verifica_AlignDb()
          Verifica_CustomTitle()
          ValueDifference(GeneralGrid, 8, 7)

          Verifica_CustomDescription()
          ValueDifference(GeneralGrid, 10, 9)


        End If


        Verifica_CustomFont()


        Verifica_ValueForeColor()
        Verifica_ValueBackColor()
        Verifica_TitleForeColor()
        Verifica_TitleBackColor()


        Verifica_CustomBitSequence()

        Verifica_CustomGain1()
        ValueDifference(ScalingGrid, 2, 1) 'twinning tra G1 range max e min

        Verifica_CustomGain2()
        ValueDifference(ScalingGrid, 6, 5) 'twinning tra G2 range max e min

        Verifica_CustomOffset1()
        ValueDifference(ScalingGrid, 4, 3) 'twinning tra Off1 range max e min

        Verifica_CustomOffset2()
        ValueDifference(ScalingGrid, 8, 7) 'twinning tra off2 range max e min

        Verifica_CustomConversionType(DisplayWindowManager.CurrentWindow.tipo)
        ComboDifference(ScalingGrid, 10, 9)
        Verifica_CustomFormat()
        ValueDifference(ScalingGrid, 12, 11)
        Verifica_CustomUnit()
        ValueDifference(ScalingGrid, 14, 13)

        Verifica_UnitEnable()

        ' The slider type is chosen by position among the first seven combo items and mapped to a
        ' POT_SLIDER_ID value. If nothing matches, potSliderTypeIdx stays 0, and that 0 is
        ' compared and stored.
        If EnabledRow(CalibrationGrid, 0) Then
          Dim potSliderTypeIdx As Integer
          Dim valstr As String
          valstr = CStr(CalibrationGrid.Rows(0).Cells(_valueColumnIndex).Value)

          If valstr = (CType(CalibrationGrid.Rows(0).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(0)).ToString Then
            potSliderTypeIdx = POT_SLIDER_ID.Pot_Sldr_Voice
          ElseIf valstr = (CType(CalibrationGrid.Rows(0).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(1)).ToString Then
            potSliderTypeIdx = POT_SLIDER_ID.Pot_Sldr_Preset
          ElseIf valstr = (CType(CalibrationGrid.Rows(0).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(2)).ToString Then
            potSliderTypeIdx = POT_SLIDER_ID.Pot_Sldr_Focus
          ElseIf valstr = (CType(CalibrationGrid.Rows(0).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(3)).ToString Then
            potSliderTypeIdx = POT_SLIDER_ID.Pot_Sldr_Zoom
          ElseIf valstr = (CType(CalibrationGrid.Rows(0).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(4)).ToString Then
            potSliderTypeIdx = POT_SLIDER_ID.Pot_Sldr_Iris
          ElseIf valstr = (CType(CalibrationGrid.Rows(0).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(5)).ToString Then
            potSliderTypeIdx = POT_SLIDER_ID.Pot_Sldr_Volume
          ElseIf valstr = (CType(CalibrationGrid.Rows(0).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(6)).ToString Then
            potSliderTypeIdx = POT_SLIDER_ID.Pot_Sldr_Gain1
          Else

          End If
          If Not DisplayWindowManager.CurrentWindow.PotSliderID = potSliderTypeIdx Then
            DisplayWindowManager.CurrentWindow.PotSliderID = potSliderTypeIdx
            _modified = True
          End If
        End If


        ' The checkbox is mirrored into CustomPotSpedDefaultSeDisab as 1 or 0. Only the
        ' transitions 0 to 1 and 1 to 0 are written, so any other stored number is left unchanged.
        If EnabledRow(CalibrationGrid, 9) Then
          If CType(CalibrationGrid.Rows(9).Cells(_valueColumnIndex).Value, Boolean) = True Then
            If DisplayWindowManager.CurrentWindow.CustomPotSpedDefaultSeDisab = 0 Then
              DisplayWindowManager.CurrentWindow.CustomPotSpedDefaultSeDisab = 1
              _modified = True
            End If
          Else
            If DisplayWindowManager.CurrentWindow.CustomPotSpedDefaultSeDisab = 1 Then
              DisplayWindowManager.CurrentWindow.CustomPotSpedDefaultSeDisab = 0
              _modified = True
            End If
          End If


        End If

        ' An orientation change also zeroes the three text widths. Text that matches neither item
        ' leaves potSliderOrientationIdx at 0.
        If EnabledRow(CalibrationGrid, 1) Then
          Dim potSliderOrientationIdx As Integer
          Dim valstr As String
          valstr = CStr(CalibrationGrid.Rows(1).Cells(_valueColumnIndex).Value)

          If valstr = (CType(CalibrationGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(0)).ToString Then
            potSliderOrientationIdx = POT_SLIDER_ORIENTATION_ID.Pot_Sldr_horizontal
          ElseIf valstr = (CType(CalibrationGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(1)).ToString Then
            potSliderOrientationIdx = POT_SLIDER_ORIENTATION_ID.Pot_Sldr_vertical_down_to_up
          Else

          End If
          If Not DisplayWindowManager.CurrentWindow.PotSliderOrientation = potSliderOrientationIdx Then
            DisplayWindowManager.CurrentWindow.PotSliderOrientation = potSliderOrientationIdx
            DisplayWindowManager.CurrentWindow.LarghezzaTesto1 = 0
            DisplayWindowManager.CurrentWindow.LarghezzaTesto2 = 0
            DisplayWindowManager.CurrentWindow.LarghezzaTestoV = 0
            _modified = True
          End If

        End If


        ' For a variable whose DevIDVAR entry on server node 0 is ElfOriented, both the designed
        ' size and the custom size at index IsTooltipShown are forced to DtbNByte. This does not
        ' raise _modified. It happens before the Ingtobin_X conversions below, which receive the
        ' same window.
        If MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayWindowManager.CurrentWindow.DbMisBasePuro_get).ElfOriented Then
          DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown) = DisplayWindowManager.CurrentWindow.DtbNByte
          DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = DisplayWindowManager.CurrentWindow.DtbNByte
        End If

        'adesso espressi in DBU e DVA
        If EnabledRow(CalibrationGrid, 3) Then

          '___________ CAMPI SLIDER MIN DEFAULT MAX
          Dim h As Double
          ' Rows 3, 5 and 7 are each read with Val and converted by Ingtobin_X into the ULong kept
          ' in the window. The minimum goes to PotLimMinCustom_NOT_scaled, the maximum to
          ' PotLimMaxCustom_NOT_scaled and the default to CustomDatoDefaultInBinario_positivo. The
          ' comparison uses the converted value, so two texts that convert to the same ULong count
          ' as no change.
          h = Val(CalibrationGrid.Rows(3).Cells(_valueColumnIndex).Value)
          Dim LimVal As ULong
          'converti
          LimVal = MdiController.ServerNodes(0).ECTCommObj.Ingtobin_X(h, DisplayWindowManager.CurrentWindow, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayWindowManager.CurrentWindow.DbMisBasePuro_get).ElfOriented)
          If Not DisplayWindowManager.CurrentWindow.PotLimMinCustom_NOT_scaled = LimVal Then
            DisplayWindowManager.CurrentWindow.PotLimMinCustom_NOT_scaled = LimVal
            _modified = True
          End If
        End If

        If EnabledRow(CalibrationGrid, 5) Then

          '___________ CAMPI SLIDER MIN DEFAULT MAX
          Dim h As Double
          h = Val(CalibrationGrid.Rows(5).Cells(_valueColumnIndex).Value)
          Dim LimVal As ULong
          'converti
          LimVal = MdiController.ServerNodes(0).ECTCommObj.Ingtobin_X(h, DisplayWindowManager.CurrentWindow, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayWindowManager.CurrentWindow.DbMisBasePuro_get).ElfOriented)
          If Not DisplayWindowManager.CurrentWindow.PotLimMaxCustom_NOT_scaled = LimVal Then
            DisplayWindowManager.CurrentWindow.PotLimMaxCustom_NOT_scaled = LimVal
            _modified = True
          End If
        End If

        If EnabledRow(CalibrationGrid, 7) Then
          Dim h As Double
          h = Val(CalibrationGrid.Rows(7).Cells(_valueColumnIndex).Value)
          Dim LimVal As ULong
          'converti
          LimVal = MdiController.ServerNodes(0).ECTCommObj.Ingtobin_X(h, DisplayWindowManager.CurrentWindow, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayWindowManager.CurrentWindow.DbMisBasePuro_get).ElfOriented)

          If Not DisplayWindowManager.CurrentWindow.CustomDatoDefaultInBinario_positivo = LimVal Then
            DisplayWindowManager.CurrentWindow.CustomDatoDefaultInBinario_positivo = LimVal
            _modified = True
          End If
        End If

        '________________________visualizzatore slider valori MIN DEFAULT MAX__________________________________
        If EnabledRow(CalibrationGrid, 3) And EnabledRow(CalibrationGrid, 5) And EnabledRow(CalibrationGrid, 7) Then
          ' The display is refreshed only when all three rows are enabled and _modified is True.
          ' _modified is a field and is not cleared in this method, so a change made earlier in
          ' this pass, or before it, also triggers the refresh.
          If _modified Then
            Visualizza_min_max_default_potenziometro(DisplayWindowManager.CurrentWindow)
          End If
        End If

        ' Row 11 is handled before row 10. If row 10 switches map visibility off in the same pass,
        ' the StoreToCalibration1Enable value just taken from row 11 is cleared again.
        If EnabledRow(CalibrationGrid, 11) Then
          If CType(CalibrationGrid.Rows(11).Cells(_valueColumnIndex).Value, Boolean) = True Then
            If DisplayWindowManager.CurrentWindow.StoreToCalibration1Enable = False Then
              DisplayWindowManager.CurrentWindow.StoreToCalibration1Enable = True
              _modified = True
            End If
          Else
            If DisplayWindowManager.CurrentWindow.StoreToCalibration1Enable = True Then
              DisplayWindowManager.CurrentWindow.StoreToCalibration1Enable = False
              _modified = True
            End If
          End If
        End If
        ' When map visibility changes, row 11 becomes read-only while the map is hidden and
        ' editable while it is shown. Switching visibility off also clears
        ' StoreToCalibration1Enable and writes False into the row 11 cell.
        If EnabledRow(CalibrationGrid, 10) Then '_________________________SEZIONE MAP____________________________________
          If Not DisplayWindowManager.CurrentWindow.StoreMapVisibility = CType(CalibrationGrid.Rows(10).Cells(_valueColumnIndex).Value, Boolean) Then
            DisplayWindowManager.CurrentWindow.StoreMapVisibility = CType(CalibrationGrid.Rows(10).Cells(_valueColumnIndex).Value, Boolean)
            If DisplayWindowManager.CurrentWindow.StoreMapVisibility = False Then
              If DisplayWindowManager.CurrentWindow.StoreToCalibration1Enable Then
                DisplayWindowManager.CurrentWindow.StoreToCalibration1Enable = False
                CalibrationGrid.Rows(11).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.StoreToCalibration1Enable
              End If
            End If
            CalibrationGrid.Rows(11).Cells(_valueColumnIndex).ReadOnly = Not DisplayWindowManager.CurrentWindow.StoreMapVisibility
            _modified = True
          End If
        End If
        If EnabledRow(CalibrationGrid, 12) Then
          If DisplayWindowManager.CurrentWindow.StoreDescriptorName <> CStr(CalibrationGrid.Rows(12).Cells(_valueColumnIndex).Value) Then
            DisplayWindowManager.CurrentWindow.StoreDescriptorName = CStr(CalibrationGrid.Rows(12).Cells(_valueColumnIndex).Value)
            _modified = True
          End If


        End If

        ' The correction type is stored as the index of the first row 13 item matching the cell
        ' text. With no match, correctionIdx stays 0.
        If EnabledRow(CalibrationGrid, 13) Then
          Dim iig As Integer
          Dim correctionIdx As Integer


          For iig = 0 To (CType(CalibrationGrid.Rows(13).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items.Count - 1)
            If CStr(CalibrationGrid.Rows(13).Cells(_valueColumnIndex).Value) = (CType(CalibrationGrid.Rows(13).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(iig)).ToString Then
              correctionIdx = iig
              Exit For
            End If
          Next
          If DisplayWindowManager.CurrentWindow.CorrectionTypeDaDDBReadOnly <> correctionIdx Then
            DisplayWindowManager.CurrentWindow.CorrectionTypeDaDDBReadOnly = correctionIdx
            _modified = True
          End If

        End If
        ' This runs for every Histo1D window, whichever calibration rows were enabled.
        RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()

      ' Windows whose tipo is 103 through 105 pass only through Verifica_Dtb and, in edit mode,
      ' Verifica_Channel.
      Case 103 To 105
        Verifica_Dtb()
        If DisplayState.DisplayForms(finestra).EditMode() = 1 Then Verifica_Channel()


    End Select

    ' This runs for every tipo, including one that matched no Case. The guard flag is cleared
    ' afterwards, so the next grid event can start a new pass.
    RisistemaColonne()
    datfont.Dispose()
    _isGridLoaded = False

  End Sub

End Class
End Namespace
