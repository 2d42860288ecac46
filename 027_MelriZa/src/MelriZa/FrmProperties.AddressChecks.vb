' Editing handlers for the property form that copy edited grid cells into
' DisplayWindowManager.CurrentWindow and write derived values back into the grids. The shared
' state is the current window, the grids addressed by fixed row numbers with the column
' _valueColumnIndex, and the _modified flag, which is raised whenever a stored value changes. The
' public check routines first return if their grid row is disabled, and most also test a
' DisplayWindowManager flag before reading the cell. The potentiometer display routine works out a
' structural range from the filtered byte count. It then clamps the window's custom limits and
' default value into that range before showing them in CalibrationGrid.
Imports DevComponents.DotNetBar.Metro
Imports DevComponents.DotNetBar.SuperGrid
Imports ECTCommLibrary.ECTCommClass
Imports VallaLin
Imports ECTDbClassLibrary
Imports LandaVik.BooleanModule
Imports LandaVik.NumericModule
Imports LandaVik.StringModule
Imports LandaVik
Imports LandaVik.LorneNex
Imports GallaNor
Imports IxneLor
Imports DisplayControl
Imports AppState
Imports DeviceLink
Imports App.Devices

Namespace MelriZa
Partial Public Class FrmProperties
    Inherits MetroForm

#Region "VARIABILI PRIVATE PROPRIETA'"


#End Region

#Region "METODI PER LA PROPRIETA'"

    ''' <summary>
    ''' Applies the AlignToDB checkbox in GeneralGrid row 2. Switching it on copies every Dtb value
    ''' of the current window into its Custom counterpart and into the matching grid cells, and also
    ''' into any optional grid that exists.
    ''' </summary>
    Public Sub Verifica_AlignDb()
        Dim alignToDB As Boolean
        ' A disabled row means the option is not editable for this window, so nothing is read or
        ' changed.
        If Not EnabledRow(GeneralGrid, 2) Then
            Exit Sub

        End If
        ' Slot flag 2 must be False for the cell to be read. When it is True, the checkbox value
        ' is ignored completely.
        If DisplayWindowManager.SlotFlagsA(2) = False Then
            alignToDB = CBool(GeneralGrid.Rows(2).Cells(_valueColumnIndex).Value)
            ' Work happens only when the checkbox differs from the stored flag. Switching the flag
            ' off only stores the flag and sets _modified, and it leaves the Custom values as they
            ' were.
            If DisplayWindowManager.CurrentWindow.AlignToDB <> alignToDB Then
                DisplayWindowManager.CurrentWindow.AlignToDB = alignToDB
                If alignToDB Then

                    DisplayWindowManager.CurrentWindow.CustomTitle = DisplayWindowManager.CurrentWindow.DtbTitle(DisplayState.LinguaDefault)
                    GeneralGrid.Rows(8).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.CustomTitle

                    DisplayWindowManager.CurrentWindow.CustomDescription = DisplayWindowManager.CurrentWindow.DtbDescription(DisplayState.LinguaDefault)
                    GeneralGrid.Rows(10).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.CustomDescription

                    ScalingGrid.Rows(2).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.DtbScaling.G1, 10, ".")
                    ScalingGrid.Rows(6).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.DtbScaling.G2, 10, ".")
                    ScalingGrid.Rows(4).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.DtbScaling.O1, 10, ".")
                    ScalingGrid.Rows(8).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.DtbScaling.O2, 10, ".")

                    ' CustomScaling and RepresentationAndControlType must be set here, before the
                    ' CalibrationGrid block. That block converts the default value with them, so
                    ' it uses the realigned scaling and sign.
                    DisplayWindowManager.CurrentWindow.CustomScaling = CType(DisplayWindowManager.CurrentWindow.DtbScaling.Clone, ScaleConverter)
                    DisplayWindowManager.CurrentWindow.RepresentationAndControlType = DisplayWindowManager.CurrentWindow.DtbRepresentationAndControlType

                    ' The cell in row 10 takes whatever row 9 currently shows, not a value from
                    ' the window object.
                    ScalingGrid.Rows(10).Cells(_valueColumnIndex).Value = ScalingGrid.Rows(9).Cells(_valueColumnIndex).Value

                    DisplayWindowManager.CurrentWindow.CustomFormat = DisplayWindowManager.CurrentWindow.DtbFormat
                    ScalingGrid.Rows(12).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.DtbFormat

                    DisplayWindowManager.CurrentWindow.CustomAuxiliaryText = DisplayWindowManager.CurrentWindow.DtbAuxiliaryText
                    ScalingGrid.Rows(14).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.DtbAuxiliaryText

                    If ColorGrid IsNot Nothing Then
                        ' The four custom colours are taken from DisplayState members as they
                        ' stand. GetNETColorFromInt then turns each one into the back colour of
                        ' its ColorGrid cell.
                        DisplayWindowManager.CurrentWindow.CustomTitleForeColor = DisplayState.MaxRows
                        Dim temp_color As Color = GetNETColorFromInt(DisplayWindowManager.CurrentWindow.CustomTitleForeColor)
                        ColorGrid.Rows(7).Cells(_valueColumnIndex).Style.BackColor = temp_color

                        DisplayWindowManager.CurrentWindow.CustomTitleBackColor = DisplayState.MaxColumns
                        temp_color = GetNETColorFromInt(DisplayWindowManager.CurrentWindow.CustomTitleBackColor)
                        ColorGrid.Rows(9).Cells(_valueColumnIndex).Style.BackColor = temp_color

                        DisplayWindowManager.CurrentWindow.CustomValueForecolor = DisplayState.RowSpacing
                        temp_color = GetNETColorFromInt(DisplayWindowManager.CurrentWindow.CustomValueForecolor)
                        ColorGrid.Rows(3).Cells(_valueColumnIndex).Style.BackColor = temp_color

                        DisplayWindowManager.CurrentWindow.CustomValueBackcolor = DisplayState.ColumnSpacing
                        temp_color = GetNETColorFromInt(DisplayWindowManager.CurrentWindow.CustomValueBackcolor)
                        ColorGrid.Rows(5).Cells(_valueColumnIndex).Style.BackColor = temp_color

                    End If

                    'gestione valori di default del potenziometro
                    If CalibrationGrid IsNot Nothing Then
                        ' The filtered byte count is always requested from the first server node.
                        ' It decides how the binary default is turned into an engineering value.
                        Dim byteFiltered As Integer = MdiController.ServerNodes(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(DisplayWindowManager.CurrentWindow, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayWindowManager.CurrentWindow.DbMisBasePuro_get()).ElfOriented)
                        DisplayWindowManager.CurrentWindow.CustomDatoDefaultInBinario_positivo = DisplayWindowManager.CurrentWindow.DtbDatoDefaultInBinario_positivo
                        CalibrationGrid.Rows(7).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.CustomScaling.BintoingDouble_X(DisplayWindowManager.CurrentWindow.CustomDatoDefaultInBinario_positivo, byteFiltered, IsSigned(DisplayWindowManager.CurrentWindow.RepresentationAndControlType)), 10, ".")

                        DisplayWindowManager.CurrentWindow.CustomPotSpedDefaultSeDisab = DisplayWindowManager.CurrentWindow.DtbPotSpedDefaultSeDisab
                        ' The checkbox is checked only when the stored value is exactly 1. Any
                        ' other number shows as unchecked.
                        CalibrationGrid.Rows(9).Cells(_valueColumnIndex).Value = (DisplayWindowManager.CurrentWindow.CustomPotSpedDefaultSeDisab = 1)

                        DisplayWindowManager.CurrentWindow.Custom_TEXTCONTROL_LimMinimum_ING_scaled = DisplayWindowManager.CurrentWindow.DtbLimMinimum_ING_scaled
                        CalibrationGrid.Rows(3).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.Custom_TEXTCONTROL_LimMinimum_ING_scaled, 10, ".")
                        DisplayWindowManager.CurrentWindow.Custom_TEXTCONTROL_LimMaximum_ING_scaled = DisplayWindowManager.CurrentWindow.DtbLimMaximum_ING_scaled
                        CalibrationGrid.Rows(5).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.Custom_TEXTCONTROL_LimMaximum_ING_scaled, 10, ".")

                    End If
                    'potenziometro speciale

                    If _gaugeGrid IsNot Nothing Then

                        ' The gauge grid gets the same minimum and maximum limits as
                        ' CalibrationGrid, but in rows 9 and 11.
                        DisplayWindowManager.CurrentWindow.Custom_TEXTCONTROL_LimMinimum_ING_scaled = DisplayWindowManager.CurrentWindow.DtbLimMinimum_ING_scaled
                        _gaugeGrid.Rows(9).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.Custom_TEXTCONTROL_LimMinimum_ING_scaled, 10, ".")
                        DisplayWindowManager.CurrentWindow.Custom_TEXTCONTROL_LimMaximum_ING_scaled = DisplayWindowManager.CurrentWindow.DtbLimMaximum_ING_scaled
                        _gaugeGrid.Rows(11).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.Custom_TEXTCONTROL_LimMaximum_ING_scaled, 10, ".")

                    End If

                End If
                ' Set for any change of the flag, whether it was switched on or off.
                _modified = True


            End If

        End If


    End Sub

    ''' <summary>
    ''' Turns the unit checkbox in ScalingGrid row 15 into the byte flag UMisEn, 1 when checked and
    ''' 0 when not.
    ''' </summary>
    Public Sub Verifica_UnitEnable()
        'verifica dell'abilitazione del campo unità 
        'necessario perché il reset di LarghezzaTesto avvenga solo quando l'utente ha modificato il campo
        'alternativamente inserire il comando di reset in "DtbUnitEnable"
        Dim UnitEnable As Byte
        If Not EnabledRow(ScalingGrid, 15) Then
            Exit Sub

        End If
        ' Row flag 15 must be False for the checkbox to be read.
        If DisplayWindowManager.RowFlags(15) = False Then
            If CBool(ScalingGrid.Rows(15).Cells(_valueColumnIndex).Value) Then
                UnitEnable = 1
            Else
                UnitEnable = 0
            End If

            ' The three text widths are reset to 0 only on a real change, so re-reading the same
            ' checkbox state leaves them alone.
            If DisplayWindowManager.CurrentWindow.UMisEn <> UnitEnable Then
                DisplayWindowManager.CurrentWindow.UMisEn = UnitEnable
                DisplayWindowManager.CurrentWindow.LarghezzaTesto1 = 0
                DisplayWindowManager.CurrentWindow.LarghezzaTesto2 = 0
                DisplayWindowManager.CurrentWindow.LarghezzaTestoV = 0
                _modified = True

            End If
        End If

    End Sub
    ''' <summary>
    ''' Shows the potentiometer limits and default values in CalibrationGrid. It also corrects
    ''' Locale as it goes: custom limits outside the structural range are replaced, and a default
    ''' outside the custom limits is clamped.
    ''' </summary>
    Sub Visualizza_min_max_default_potenziometro(ByRef Locale As CtrlWinClass)
        CalibrationGrid.Rows(2).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(Locale.DtbLimMinimum_ING_scaled, 10, ".")
        CalibrationGrid.Rows(4).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(Locale.DtbLimMaximum_ING_scaled, 10, ".")
        Dim byteFiltered As Integer = MdiController.ServerNodes(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(Locale, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(Locale.DbMisBasePuro_get()).ElfOriented)
        ' The structural range depends only on byteFiltered and the sign. If RaiseToPower(256, 2)
        ' gives 65536, an unsigned value spans 0 to 65535 and a signed value spans -32768 to
        ' 32767.
        Locale.PotMinStrutturale_ING_scaled = 0
        If IsSigned(Locale.RepresentationAndControlType) Then
            Locale.PotMinStrutturale_ING_scaled = -DeviceLinkModule.RaiseToPower(256, CUShort(byteFiltered)) / 2
        End If
        Locale.PotMaxStrutturale_ING_scaled = DeviceLinkModule.RaiseToPower(256, CUShort(byteFiltered)) - 1
        If IsSigned(Locale.RepresentationAndControlType) Then
            Locale.PotMaxStrutturale_ING_scaled = DeviceLinkModule.RaiseToPower(256, CUShort(byteFiltered)) / 2 - 1
        End If
        ' The structural bounds are first passed through ForcePositive with the same byte count
        ' and sign. BintoingDouble_X then turns them into values through the custom scaling.
        Dim D_MinStrutturale_NOTscaled = Locale.CustomScaling.BintoingDouble_X(ForcePositive(Locale.PotMinStrutturale_ING_scaled, byteFiltered, IsSigned(Locale.RepresentationAndControlType)), byteFiltered, IsSigned(Locale.RepresentationAndControlType))
        Dim D_MaxStrutturale_NOTscaled = Locale.CustomScaling.BintoingDouble_X(ForcePositive(Locale.PotMaxStrutturale_ING_scaled, byteFiltered, IsSigned(Locale.RepresentationAndControlType)), byteFiltered, IsSigned(Locale.RepresentationAndControlType))
        Dim s_MinStrutturale As String = NUM_to_STRINGA_decimali_significativi(D_MinStrutturale_NOTscaled, 10, ".")
        Dim s_MaxStrutturale As String = NUM_to_STRINGA_decimali_significativi(D_MaxStrutturale_NOTscaled, 10, ".")
        ' The converted structural bounds are added in brackets to the localized headers of rows 3
        ' and 5, so the user can see the allowed range.
        CalibrationGrid.Rows(3).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TEXT36", Nothing)) & " (" & s_MinStrutturale & ")"
        CalibrationGrid.Rows(5).HeaderCell.Value = Trim(MdiController.GetLocalizedText("frmProp", "TEXT37", Nothing)) & " (" & s_MaxStrutturale & ")"
        'controllano che PotLimMinCustom e PotLimMaxCustom non escano dal minimo e massimo della misura
        Dim D_MinMisura = Locale.CustomScaling.BintoingDouble_X(Locale.PotLimMinCustom_NOT_scaled, byteFiltered, IsSigned(Locale.RepresentationAndControlType))
        Dim D_MaxMisura = Locale.CustomScaling.BintoingDouble_X(Locale.PotLimMaxCustom_NOT_scaled, byteFiltered, IsSigned(Locale.RepresentationAndControlType))
        ' If either custom limit is outside the structural range, both limits are replaced with
        ' the structural bounds. A single bad limit therefore resets the pair.
        If D_MinMisura < D_MinStrutturale_NOTscaled Or D_MaxMisura > D_MaxStrutturale_NOTscaled Then
            D_MinMisura = D_MinStrutturale_NOTscaled
            Locale.PotLimMinCustom_NOT_scaled = ForcePositive(Locale.PotMinStrutturale_ING_scaled, byteFiltered, IsSigned(Locale.RepresentationAndControlType))
            D_MaxMisura = D_MaxStrutturale_NOTscaled
            Locale.PotLimMaxCustom_NOT_scaled = ForcePositive(Locale.PotMaxStrutturale_ING_scaled, byteFiltered, IsSigned(Locale.RepresentationAndControlType))
        End If
        ' The limits are converted again after the possible reset, so rows 3 and 5 show the values
        ' that are now stored.
        Dim D_MinMisura_NOTscaled As Double = Locale.CustomScaling.BintoingDouble_X(Locale.PotLimMinCustom_NOT_scaled, byteFiltered, IsSigned(Locale.RepresentationAndControlType))
        Dim D_MaxMisura_NOTscaled As Double = Locale.CustomScaling.BintoingDouble_X(Locale.PotLimMaxCustom_NOT_scaled, byteFiltered, IsSigned(Locale.RepresentationAndControlType))
        'controlli default vs limMaxMin Custom
        Dim D_DefaultInMisura_scaled As Double = Locale.CustomScaling.BintoingDouble_X(Locale.CustomDatoDefaultInBinario_positivo, byteFiltered, IsSigned(Locale.RepresentationAndControlType))
        ' The default is clamped into the custom range and stored back in binary through
        ' Ingtobin_X. For example, with limits 0 to 100, a default of 120 becomes 100.
        If D_DefaultInMisura_scaled < D_MinMisura Then
            D_DefaultInMisura_scaled = D_MinMisura
            Locale.CustomDatoDefaultInBinario_positivo = Locale.CustomScaling.Ingtobin_X(ForcePositive(D_DefaultInMisura_scaled, byteFiltered, IsSigned(Locale.RepresentationAndControlType)), byteFiltered, IsSigned(Locale.RepresentationAndControlType), False)
        End If
        If D_DefaultInMisura_scaled > D_MaxMisura Then
            D_DefaultInMisura_scaled = D_MaxMisura
            Locale.CustomDatoDefaultInBinario_positivo = Locale.CustomScaling.Ingtobin_X(ForcePositive(D_DefaultInMisura_scaled, byteFiltered, IsSigned(Locale.RepresentationAndControlType)), byteFiltered, IsSigned(Locale.RepresentationAndControlType), False)
        End If
        CalibrationGrid.Rows(3).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(D_MinMisura_NOTscaled, 10, ".")
        CalibrationGrid.Rows(5).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(D_MaxMisura_NOTscaled, 10, ".")
        ' Row 6 shows the database default, converted with the database representation type. Row 7
        ' shows the custom default, which may have just been clamped, converted with the current
        ' type.
        CalibrationGrid.Rows(6).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(Locale.CustomScaling.BintoingDouble_X(Locale.DtbDatoDefaultInBinario_positivo, byteFiltered, IsSigned(Locale.DtbRepresentationAndControlType)), 10, ".")
        CalibrationGrid.Rows(7).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(Locale.CustomScaling.BintoingDouble_X(Locale.CustomDatoDefaultInBinario_positivo, byteFiltered, IsSigned(Locale.RepresentationAndControlType)), 10, ".")


    End Sub
    ''' <summary>
    ''' Reads the address text in GeneralGrid row 3 and the size chosen in row 4. It resolves them
    ''' on a clone of the current window, decides the byte size, sets the title, and then copies the
    ''' resolved address and size into the current window.
    ''' </summary>
    Public Sub VerificaAddressMem()

        If Not EnabledRow(GeneralGrid, 3) Then
            Exit Sub
        End If

        ' This text is both parsed as an address and, for some variables, used directly as the
        ' window title.
        Dim s As String = GeneralGrid.Rows(3).Cells(_valueColumnIndex).Value
        '***************
        'size
        '***************
        Dim size As Integer = DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)
        ' The size the user chose in the combo box. It is kept unless the address resolves to a
        ' different pointer.
        Dim temp As Integer = CInt(GeneralGrid.Rows(4).Cells(_valueColumnIndex).Value)
        Dim VarAddressAndSize_temp As New MyVarAddressAndSize
        VarAddressAndSize_temp = DisplayWindowManager.CurrentWindow.VarAddressAndSize
        '***************
        '*Si calcola un oggetto temporaneo per controllare se il puntatore è cambiato
        Dim CtrlLocale_temp As CtrlWinClass = CType(DisplayWindowManager.CurrentWindow.Clone, CtrlWinClass)
        ' The address is resolved on a clone, so the current window still holds the old address
        ' for the comparisons below.
        CtrlLocale_temp.VarAddressAndSize.CalcolaIndirizzoASize(MdiController.ServerNodes(0).ECTCommObj, CtrlLocale_temp.DbMisBasePuro_get(), DisplayState.IsTooltipShown, s, 0)
        ' When the pointer changes and the variable is not dynamic, the variable's designed size
        ' replaces the user's choice.
        If Not CtrlLocale_temp.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue = DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue Then
            'sele il puntatore è cambiato si usa il nuovo VariableDesignedSize  altrimenti la precedente
            If Not CtrlLocale_temp.VarAddressAndSize.VarSource.Type = AddressType.VariabileDinamica Then
                'se il puntatore è cambiato si usa un nuovo VariableDesignedSize
                temp = CtrlLocale_temp.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown)
            End If
        End If

        ' The size is kept between 1 and 8 bytes. For example, 0 becomes 1 and 12 becomes 8, which
        ' also keeps the combo index below in range.
        If temp <= 0 Then temp = 1
        If temp > 8 Then temp = 8
        CtrlLocale_temp.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = temp
        If CtrlLocale_temp.VarAddressAndSize.VarSource.Type = AddressType.VariabileDinamica Then CtrlLocale_temp.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown) = temp ' se cambio essendo esso una costante gestita nel db
        '***************

        If Not DisplayWindowManager.CurrentWindow.VarAddressAndSize.Equals(CtrlLocale_temp.VarAddressAndSize) Then
            'variazione di parametro
            DisplayWindowManager.CurrentWindow.DtbNByte = temp
            ' Reached only when Equals finds a difference between the old and new address and
            ' size. The text widths are then reset and the window is marked as modified.
            DisplayWindowManager.CurrentWindow.LarghezzaTesto1 = 0
            DisplayWindowManager.CurrentWindow.LarghezzaTesto2 = 0
            DisplayWindowManager.CurrentWindow.LarghezzaTestoV = 0
            _modified = True
        End If
        ' Both conditions are always evaluated, because the line uses Or. A device variable that
        ' is not ElfOriented, or a binary data area, gets a title made from the hexadecimal
        ' address.
        If Not MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayWindowManager.CurrentWindow.DbMisBasePuro_get()).ElfOriented Or CtrlLocale_temp.VarAddressAndSize.VarSource.Type = AddressType.AreaDatiBinari Then 'tags legato al vostro sviluppo
            'mette un titolo generico che verra comunque corretto
            DisplayWindowManager.CurrentWindow.CustomTitle = "0x" & Hex(CtrlLocale_temp.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue)
            ' For binary data areas the static table index is added to the title. For example,
            ' address 4096 with index 3 gives 0x1000(*3).
            If CtrlLocale_temp.VarAddressAndSize.VarSource.Type = AddressType.AreaDatiBinari Then DisplayWindowManager.CurrentWindow.CustomTitle = DisplayWindowManager.CurrentWindow.CustomTitle & "(*" & Trim(Str(CtrlLocale_temp.VarAddressAndSize.VarSource.StaticTableIndex)) & ")"
        Else
            ' For other variables the address text the user typed becomes the title.
            DisplayWindowManager.CurrentWindow.CustomTitle = s
        End If

        ' The current window receives the resolved address only after it has been compared with
        ' the old one.
        DisplayWindowManager.CurrentWindow.VarAddressAndSize = CtrlLocale_temp.VarAddressAndSize
        ' The combo item index is the size minus 1, so the list must hold at least as many items
        ' as the largest size, which is 8.
        GeneralGrid.Rows(4).Cells(_valueColumnIndex).Value = CType(GeneralGrid.Rows(4).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(temp - 1).ToString()

    End Sub

#End Region
End Class
End Namespace
