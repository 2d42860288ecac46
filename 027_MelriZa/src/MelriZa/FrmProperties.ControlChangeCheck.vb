' Applies the values edited in the properties form to every selected control of one display
' window, then redraws that window and refreshes its calibration, communication and learn state.
' The form's working values in DisplayWindowManager.CurrentWindow are compared field by field with
' _controlWindow, and most fields are written into a selected CtrlWinClass only where the two
' differ, so values the user left alone stay as each control had them. Style fields are applied to
' the whole selection, each behind its own flag; fields tied to one control's data and commands
' are applied only when exactly one control is selected. Each processed control gets an undo push
' before its changes and a redo push after being re-placed on its form.
Imports FensaVo
Imports VallaLin
Imports TalvaLor
Imports ECTDbClassLibrary
Imports GallaNor
Imports LorneDor

Namespace MelriZa
Partial Public Class FrmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm


    ''' <summary>
    ''' finestra is used both as the key into ControlCache and as the index into DisplayForms, so
    ''' both must hold an entry for it. Edits are applied only when _modified is True, but the
    ''' refresh calls after the loop run on every call, so a call with no pending edits still
    ''' redraws and refreshes the window.
    ''' </summary>
    Public Sub Verifica_Se_Controdamodificare_is_cambiato_e_Aggiorna_finestra(ByVal finestra As Integer)
        ' Set when at least one selected control has been processed; after the loop it decides
        ' only whether the selection is refreshed.
        Dim OneOrMoreControlsUpdated As Boolean
        OneOrMoreControlsUpdated = False

        'NOTA BENE:  IN QUESTE COME IN ALTRE SUBROUTINES CHE VERIFICANO SE CI SONO STATE MODIFICHE,
        'NON C'E' BISOGNO DI FARE CONTROLLI DEL TIPO" SE IL VALORE ATTUALMENTE NEL CONTROLLO DIFFERISCE DA
        'QUELLO IN M5, ALLORA ...."
        ' il NON FARE QUESTO CONTROLLO CI SERVE PER FARE UN DISEGNO O UNA NUOVA FINESTRA CON IL DB RELOAD FORZATO
        ' ---IN CASI DI RIPRESA DI PROGETTO ESISTENTE O COSTRUTTO DI UNA FINESTRA MANCANTE O
        ' ---IN CASO DI UNA FINESTRA DEVIATA IN SIMULAZIONE, NEL QUALE CASO VOGLIAMO SEMPRE FARE UN DISEGNO

        If _modified Then
            ' Every cached control of the window is visited, but unselected ones are skipped
            ' entirely: they get no undo state, no change, no redraw.
            For Each infocontrol As CtrlWinClass In AppState.DisplayState.ControlCache(finestra).Values
                If infocontrol.Selected Then
                    ' The undo state is pushed before any property is touched, so it records the
                    ' control as it was; the PushRedoState at the end of this iteration records it
                    ' afterwards, giving one undo/redo pair per control.
                    AppState.DisplayState.DisplayForms(finestra).PushUndoState(infocontrol)
                    ' This group holds the style properties applied to the whole selection. Each
                    ' is written only when its flag is not set and the form's value differs from
                    ' _controlWindow. Because the comparison is against _controlWindow rather than
                    ' against the control, an untouched field is not overwritten. Example: three
                    ' selected controls with red, green and blue value backcolors, and
                    ' CurrentWindow differing from _controlWindow only in the font:
                    ' CustomValueBackcolor compares equal, so each control keeps its own color
                    ' while all three receive the new font.
                    If AppState.DisplayState.DisplayForms(finestra).CountSelected() >= 1 Then
                        ' When SlotFlagsA(0) is set, the control keeps the database binding it
                        ' already has.
                        If Not DisplayControl.DisplayWindowManager.SlotFlagsA(0) Then
                            ' The complete DbMis string is compared as a whole; a different value
                            ' on the form is resolved into its parts before it is stored on the
                            ' control.
                            If Not (DisplayControl.DisplayWindowManager.CurrentWindow.DbMisCompleto_get() = _controlWindow.DbMisCompleto_get()) Then

                                ' These three receive the installation, the form and the
                                ' description from the DeviceXmlStore lookup below, and are then
                                ' passed together to DbMis_set.
                                Dim Installazione_loc_Orig As String
                                Dim forma_loc_Orig As String
                                Dim Descrizione_loc_Orig As String
                                Installazione_loc_Orig = ""
                                forma_loc_Orig = ""
                                Descrizione_loc_Orig = ""

                                'non serve full=true in quanto e' da controllo, e non possiamo ancora specificare il percorso completo, e' automaticamente
                                '  desunto dalla EMK composta assieme ad installazione e form in corso
                                App.Devices.MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM(DisplayControl.DisplayWindowManager.CurrentWindow.DbMisCompleto_get(), Installazione_loc_Orig, forma_loc_Orig, Descrizione_loc_Orig)

                                'giu' fatto PRIMA:  DbMis_set è "Bello" in quanto la stringa della configurazione Nota e' del tipo   "Installazione\Device\Form"
                                '                   potrebbe essere invece  "Installazione"  e basta  (senza ulteriori elementi)
                                '                   in questo caso il metodo imposta STATUS=NONVALIDO
                                '                   lo stesso STATUS=NONVALIDO se stringa mal formattata
                                infocontrol.DbMis_set(Installazione_loc_Orig, forma_loc_Orig, Descrizione_loc_Orig)
                                ' The base value is aligned with the form window separately from
                                ' DbMis_set, and only when the two differ.
                                If infocontrol.DbMisBasePuro_get() <> DisplayControl.DisplayWindowManager.CurrentWindow.DbMisBasePuro_get() Then
                                    infocontrol.DbMisBasePuro_set(DisplayControl.DisplayWindowManager.CurrentWindow.DbMisBasePuro_get())
                                End If
                            End If
                        End If


                        ' The blocks that follow share one shape: a flag from SlotFlagsA, RowFlags
                        ' or ColumnFlags skips the property when set; otherwise the form's value
                        ' is copied only if it differs from _controlWindow. The flag indices do
                        ' not follow the order of the properties, so match each property to its
                        ' flag by reading its block.
                        If Not DisplayControl.DisplayWindowManager.SlotFlagsA(2) Then
                            If Not (DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB = _controlWindow.AlignToDB) Then
                                infocontrol.AlignToDB = DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB
                            End If
                        End If


                        If Not DisplayControl.DisplayWindowManager.RowFlags(14) Then
                            If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CustomAuxiliaryText = _controlWindow.CustomAuxiliaryText) Then
                                infocontrol.CustomAuxiliaryText = DisplayControl.DisplayWindowManager.CurrentWindow.CustomAuxiliaryText
                            End If
                        End If


                        If Not DisplayControl.DisplayWindowManager.RowFlags(12) Then
                            If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CustomFormat = _controlWindow.CustomFormat) Then
                                infocontrol.CustomFormat = DisplayControl.DisplayWindowManager.CurrentWindow.CustomFormat
                            End If
                        End If


                        If Not DisplayControl.DisplayWindowManager.RowFlags(15) Then
                            If Not (DisplayControl.DisplayWindowManager.CurrentWindow.UMisEn = _controlWindow.UMisEn) Then
                                infocontrol.UMisEn = DisplayControl.DisplayWindowManager.CurrentWindow.UMisEn
                            End If
                        End If


                        ' From here the guards read ColumnFlags: 13 for the auxiliary text
                        ' position, 11 for the title position, 5 and 3 for the value back and fore
                        ' colors, 9 and 7 for the title back and fore colors, and 1 for the font.
                        If Not DisplayControl.DisplayWindowManager.ColumnFlags(13) Then
                            If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CustomAuxiliaryTextPosition = _controlWindow.CustomAuxiliaryTextPosition) Then
                                infocontrol.CustomAuxiliaryTextPosition = DisplayControl.DisplayWindowManager.CurrentWindow.CustomAuxiliaryTextPosition
                            End If
                        End If


                        If Not DisplayControl.DisplayWindowManager.ColumnFlags(11) Then
                            If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitlePosition = _controlWindow.CustomTitlePosition) Then
                                infocontrol.CustomTitlePosition = DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitlePosition
                            End If
                        End If

                        If Not DisplayControl.DisplayWindowManager.ColumnFlags(5) Then
                            If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CustomValueBackcolor = _controlWindow.CustomValueBackcolor) Then
                                infocontrol.CustomValueBackcolor = DisplayControl.DisplayWindowManager.CurrentWindow.CustomValueBackcolor
                            End If
                        End If

                        If Not DisplayControl.DisplayWindowManager.ColumnFlags(3) Then
                            If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CustomValueForecolor = _controlWindow.CustomValueForecolor) Then
                                infocontrol.CustomValueForecolor = DisplayControl.DisplayWindowManager.CurrentWindow.CustomValueForecolor
                            End If
                        End If

                        If Not DisplayControl.DisplayWindowManager.ColumnFlags(9) Then
                            If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitleBackColor = _controlWindow.CustomTitleBackColor) Then
                                infocontrol.CustomTitleBackColor = DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitleBackColor
                            End If
                        End If


                        If Not DisplayControl.DisplayWindowManager.ColumnFlags(7) Then
                            If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitleForeColor = _controlWindow.CustomTitleForeColor) Then
                                infocontrol.CustomTitleForeColor = DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitleForeColor
                            End If
                        End If


                        If Not DisplayControl.DisplayWindowManager.ColumnFlags(1) Then
                            If Not (DisplayControl.DisplayWindowManager.CurrentWindow.ControlFont.Equals(_controlWindow.ControlFont)) Then

                                ' Each control receives its own new Font built from the form
                                ' font's name, size and style instead of sharing the form's Font
                                ' object. Font attributes other than these three take the
                                ' constructor's defaults.
                                infocontrol.ControlFont = New System.Drawing.Font(DisplayControl.DisplayWindowManager.CurrentWindow.ControlFont.Name, DisplayControl.DisplayWindowManager.CurrentWindow.ControlFont.Size, DisplayControl.DisplayWindowManager.CurrentWindow.ControlFont.Style)

                                ' PER IL RIDISEGNO VENGA ricalcolato secondo il nuovo stile
                                infocontrol.LarghezzaTesto1 = 0
                                ' If exactly one control is selected, these zeros are overwritten
                                ' from the form window's widths at the end of the single-selection
                                ' branch. They therefore remain zero only when more than one
                                ' control is selected.
                                infocontrol.LarghezzaTesto2 = 0
                                infocontrol.LarghezzaTestoV = 0
                            End If
                        End If
                    End If

                    ' Address, title, description, bit, scaling, limits, alert ranges, gauge,
                    ' store and command settings are applied only when CountSelected reports
                    ' exactly one control. With two or more selected, this whole block is skipped
                    ' and only the style group above has any effect.
                    If AppState.DisplayState.DisplayForms(finestra).CountSelected() = 1 Then


                        ' Unlike the other checks, the address is compared with the control's own
                        ' value rather than with _controlWindow, so any difference is copied, even
                        ' one not made in this edit. The channel index is copied together with it
                        ' so the two stay consistent.
                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.Equals(infocontrol.VarAddressAndSize)) Then 'this checks full address, full size, ...
                            infocontrol.VarAddressAndSize = DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize
                            infocontrol.DtbChannelIndex = DisplayControl.DisplayWindowManager.CurrentWindow.DtbChannelIndex
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitle = _controlWindow.CustomTitle) Then
                            infocontrol.CustomTitle = DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitle
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CustomDescription = _controlWindow.CustomDescription) Then
                            infocontrol.CustomDescription = DisplayControl.DisplayWindowManager.CurrentWindow.CustomDescription
                        End If


                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.BitSequence = _controlWindow.BitSequence) Then
                            infocontrol.BitSequence = DisplayControl.DisplayWindowManager.CurrentWindow.BitSequence
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.BitIndex = _controlWindow.BitIndex) Then
                            infocontrol.BitIndex = DisplayControl.DisplayWindowManager.CurrentWindow.BitIndex    'questo è solo per gauge bit display
                        End If

                        ' Scaling is compared through IsEqual and stored as a Clone, so the
                        ' control is given a Clone rather than the form window's own instance.
                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CustomScaling.IsEqual(_controlWindow.CustomScaling)) Then
                            infocontrol.CustomScaling = DisplayControl.DisplayWindowManager.CurrentWindow.CustomScaling.Clone
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.RepresentationAndControlType = _controlWindow.RepresentationAndControlType) Then
                            infocontrol.RepresentationAndControlType = DisplayControl.DisplayWindowManager.CurrentWindow.RepresentationAndControlType
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.PotSliderOrientation = _controlWindow.PotSliderOrientation) Then
                            infocontrol.PotSliderOrientation = DisplayControl.DisplayWindowManager.CurrentWindow.PotSliderOrientation
                        End If
                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CustomPotSpedDefaultSeDisab = _controlWindow.CustomPotSpedDefaultSeDisab) Then
                            infocontrol.CustomPotSpedDefaultSeDisab = DisplayControl.DisplayWindowManager.CurrentWindow.CustomPotSpedDefaultSeDisab
                        End If


                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.PotLimMinCustom_NOT_scaled = _controlWindow.PotLimMinCustom_NOT_scaled) Then
                            infocontrol.PotLimMinCustom_NOT_scaled = DisplayControl.DisplayWindowManager.CurrentWindow.PotLimMinCustom_NOT_scaled
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.PotLimMaxCustom_NOT_scaled = _controlWindow.PotLimMaxCustom_NOT_scaled) Then
                            infocontrol.PotLimMaxCustom_NOT_scaled = DisplayControl.DisplayWindowManager.CurrentWindow.PotLimMaxCustom_NOT_scaled
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.PotSliderID = _controlWindow.PotSliderID) Then
                            infocontrol.PotSliderID = DisplayControl.DisplayWindowManager.CurrentWindow.PotSliderID
                        End If


                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.LedLimMinIng = _controlWindow.LedLimMinIng) Then
                            infocontrol.LedLimMinIng = DisplayControl.DisplayWindowManager.CurrentWindow.LedLimMinIng
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.LedLimMaxIng = _controlWindow.LedLimMaxIng) Then
                            infocontrol.LedLimMaxIng = DisplayControl.DisplayWindowManager.CurrentWindow.LedLimMaxIng
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.LowerBound = _controlWindow.LowerBound) Then
                            infocontrol.LowerBound = DisplayControl.DisplayWindowManager.CurrentWindow.LowerBound
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.UpperBound = _controlWindow.UpperBound) Then
                            infocontrol.UpperBound = DisplayControl.DisplayWindowManager.CurrentWindow.UpperBound
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.LedColorID = _controlWindow.LedColorID) Then
                            infocontrol.LedColorID = DisplayControl.DisplayWindowManager.CurrentWindow.LedColorID
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.LedOrGaugeOrCustomControlSize = _controlWindow.LedOrGaugeOrCustomControlSize) Then
                            infocontrol.LedOrGaugeOrCustomControlSize = DisplayControl.DisplayWindowManager.CurrentWindow.LedOrGaugeOrCustomControlSize
                        End If

                        ' The red, yellow and ok ranges are compared in string form and written
                        ' back through the matching Set...FromString method. The string returned
                        ' by each Get...String must therefore be one that its setter accepts.
                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.GetRedAlertRangeValuesString() = _controlWindow.GetRedAlertRangeValuesString()) Then
                            infocontrol.SetRedAlertRangeValuesFromString(DisplayControl.DisplayWindowManager.CurrentWindow.GetRedAlertRangeValuesString())
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.GetYellowAlertRangeValuesString() = _controlWindow.GetYellowAlertRangeValuesString()) Then
                            infocontrol.SetYellowAlertRangeValuesFromString(DisplayControl.DisplayWindowManager.CurrentWindow.GetYellowAlertRangeValuesString())
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.GetOkRangeValuesString() = _controlWindow.GetOkRangeValuesString()) Then
                            infocontrol.SetOkRangeValuesFromString(DisplayControl.DisplayWindowManager.CurrentWindow.GetOkRangeValuesString())
                        End If


                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.GaugeRequestedDivider = _controlWindow.GaugeRequestedDivider) Then
                            infocontrol.GaugeRequestedDivider = DisplayControl.DisplayWindowManager.CurrentWindow.GaugeRequestedDivider
                        End If


                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.GaugeDelay = _controlWindow.GaugeDelay) Then
                            infocontrol.GaugeDelay = DisplayControl.DisplayWindowManager.CurrentWindow.GaugeDelay
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.GaugeMajor = _controlWindow.GaugeMajor) Then
                            infocontrol.GaugeMajor = DisplayControl.DisplayWindowManager.CurrentWindow.GaugeMajor
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.GaugeType = _controlWindow.GaugeType) Then
                            infocontrol.GaugeType = DisplayControl.DisplayWindowManager.CurrentWindow.GaugeType
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.GaugeOrientation = _controlWindow.GaugeOrientation) Then
                            infocontrol.GaugeOrientation = DisplayControl.DisplayWindowManager.CurrentWindow.GaugeOrientation
                        End If


                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.Gauge_AllowUserChange = _controlWindow.Gauge_AllowUserChange) Then
                            infocontrol.Gauge_AllowUserChange = DisplayControl.DisplayWindowManager.CurrentWindow.Gauge_AllowUserChange
                        End If
                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.Custom_TEXTCONTROL_LimMinimum_ING_scaled = _controlWindow.Custom_TEXTCONTROL_LimMinimum_ING_scaled) Then
                            infocontrol.Custom_TEXTCONTROL_LimMinimum_ING_scaled = DisplayControl.DisplayWindowManager.CurrentWindow.Custom_TEXTCONTROL_LimMinimum_ING_scaled
                        End If
                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.Custom_TEXTCONTROL_LimMaximum_ING_scaled = _controlWindow.Custom_TEXTCONTROL_LimMaximum_ING_scaled) Then
                            infocontrol.Custom_TEXTCONTROL_LimMaximum_ING_scaled = DisplayControl.DisplayWindowManager.CurrentWindow.Custom_TEXTCONTROL_LimMaximum_ING_scaled
                        End If


                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.StoreToCalibration1Enable = _controlWindow.StoreToCalibration1Enable) Then
                            infocontrol.StoreToCalibration1Enable = DisplayControl.DisplayWindowManager.CurrentWindow.StoreToCalibration1Enable
                        End If
                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CustomDatoDefaultInBinario_positivo = _controlWindow.CustomDatoDefaultInBinario_positivo) Then
                            infocontrol.CustomDatoDefaultInBinario_positivo = DisplayControl.DisplayWindowManager.CurrentWindow.CustomDatoDefaultInBinario_positivo
                        End If
                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.StoreMapVisibility = _controlWindow.StoreMapVisibility) Then
                            infocontrol.StoreMapVisibility = DisplayControl.DisplayWindowManager.CurrentWindow.StoreMapVisibility
                        End If


                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.StoreDescriptorName = _controlWindow.StoreDescriptorName) Then
                            infocontrol.StoreDescriptorName = DisplayControl.DisplayWindowManager.CurrentWindow.StoreDescriptorName
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CorrectionTypeDaDDBReadOnly = _controlWindow.CorrectionTypeDaDDBReadOnly) Then
                            infocontrol.CorrectionTypeDaDDBReadOnly = DisplayControl.DisplayWindowManager.CurrentWindow.CorrectionTypeDaDDBReadOnly
                        End If

                        ' FullAddressProperty, VariableDesignedSize and CustomSize are indexed by
                        ' AppState.DisplayState.IsTooltipShown, so only the entry for the current
                        ' value of that state is read and written. The address is compared on
                        ' ReadOnlyAddressValue but assigned as the whole property.
                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue = _controlWindow.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue) Then
                            infocontrol.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown) = DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown)
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.VariableDesignedSize(AppState.DisplayState.IsTooltipShown) = _controlWindow.VarAddressAndSize.VarSource.VariableDesignedSize(AppState.DisplayState.IsTooltipShown)) Then
                            infocontrol.VarAddressAndSize.VarSource.VariableDesignedSize(AppState.DisplayState.IsTooltipShown) = DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.VariableDesignedSize(AppState.DisplayState.IsTooltipShown)
                        End If


                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown) = _controlWindow.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown)) Then
                            infocontrol.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown) = DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown)
                        End If

                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CommandEnabled = _controlWindow.CommandEnabled) Then
                            infocontrol.CommandEnabled = DisplayControl.DisplayWindowManager.CurrentWindow.CommandEnabled
                        End If


                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CommandValue_ON = _controlWindow.CommandValue_ON) Then
                            infocontrol.CommandValue_ON = DisplayControl.DisplayWindowManager.CurrentWindow.CommandValue_ON
                        End If


                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CommandValue_OFF = _controlWindow.CommandValue_OFF) Then
                            infocontrol.CommandValue_OFF = DisplayControl.DisplayWindowManager.CurrentWindow.CommandValue_OFF
                        End If


                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CommandImage_Type = _controlWindow.CommandImage_Type) Then
                            infocontrol.CommandImage_Type = DisplayControl.DisplayWindowManager.CurrentWindow.CommandImage_Type
                        End If


                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CommandShortCutIndex = _controlWindow.CommandShortCutIndex) Then
                            infocontrol.CommandShortCutIndex = DisplayControl.DisplayWindowManager.CurrentWindow.CommandShortCutIndex
                        End If

                        ' A new command size invalidates the measured text widths. They are zeroed
                        ' on the form window, and because the widths are copied into the control
                        ' at the end of this branch, the control ends with zero widths as well.
                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CommandSize = _controlWindow.CommandSize) Then
                            infocontrol.CommandSize = DisplayControl.DisplayWindowManager.CurrentWindow.CommandSize
                            DisplayControl.DisplayWindowManager.CurrentWindow.LarghezzaTesto1 = 0
                            DisplayControl.DisplayWindowManager.CurrentWindow.LarghezzaTesto2 = 0
                            DisplayControl.DisplayWindowManager.CurrentWindow.LarghezzaTestoV = 0
                            infocontrol.CommandSizeIsDefined = False 'SICCOME FORZIAMO IL DISEGNO E SE NON LO RIDEFINIAMO FALSE NON VIENE RIFATTO IL CALCOLO DELLE MONTLI, ...
                        End If


                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CommandHue = _controlWindow.CommandHue) Then
                            infocontrol.CommandHue = DisplayControl.DisplayWindowManager.CurrentWindow.CommandHue
                        End If


                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.CustomSliderManagement = _controlWindow.CustomSliderManagement) Then
                            infocontrol.CustomSliderManagement = DisplayControl.DisplayWindowManager.CurrentWindow.CustomSliderManagement
                        End If


                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.SliderEnabled = _controlWindow.SliderEnabled) Then
                            infocontrol.SliderEnabled = DisplayControl.DisplayWindowManager.CurrentWindow.SliderEnabled
                        End If


                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.SliderNonAutomaticDisabling = _controlWindow.SliderNonAutomaticDisabling) Then
                            infocontrol.SliderNonAutomaticDisabling = DisplayControl.DisplayWindowManager.CurrentWindow.SliderNonAutomaticDisabling
                        End If


                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.SliderMaximumPercentageChange = _controlWindow.SliderMaximumPercentageChange) Then
                            infocontrol.SliderMaximumPercentageChange = DisplayControl.DisplayWindowManager.CurrentWindow.SliderMaximumPercentageChange
                        End If


                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.SliderChangeInstantlyApplied = _controlWindow.SliderChangeInstantlyApplied) Then
                            infocontrol.SliderChangeInstantlyApplied = DisplayControl.DisplayWindowManager.CurrentWindow.SliderChangeInstantlyApplied
                        End If
                        If Not (DisplayControl.DisplayWindowManager.CurrentWindow.EsponenteBase2NByteMemDumpRiga = _controlWindow.EsponenteBase2NByteMemDumpRiga) Then
                            infocontrol.EsponenteBase2NByteMemDumpRiga = DisplayControl.DisplayWindowManager.CurrentWindow.EsponenteBase2NByteMemDumpRiga
                        End If

                        '/qui assicuriamo consistenza tra i due infocontrol  (anche nella gestione automatica dei checks
                        infocontrol.LarghezzaTesto1 = DisplayControl.DisplayWindowManager.CurrentWindow.LarghezzaTesto1
                        ' The widths are copied here without any comparison. In the
                        ' single-selection case this replaces the zeros set by a font change
                        ' above, and it carries through the zeros set by a command size change.
                        infocontrol.LarghezzaTesto2 = DisplayControl.DisplayWindowManager.CurrentWindow.LarghezzaTesto2
                        infocontrol.LarghezzaTestoV = DisplayControl.DisplayWindowManager.CurrentWindow.LarghezzaTestoV

                    End If

                    ' Potentiometer handling runs for every selected potentiometer control,
                    ' whatever the selection count, after its properties have been updated.
                    If infocontrol.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then
                        'per tornare allo stato iniziale un istante e poi gestirla un piu' avanti
                        AppState.DisplayState.DisplayForms(CInt(infocontrol.windowindex)).RefreshView()
                        Dim dontaddnew As Boolean = False
                        ' dontaddnew is passed as False. The returned object is used on the next
                        ' line without a check, so this call must return a potentiometer for the
                        ' control's key.
                        Dim pcontrollo_tipo_potenziometro_completo As Controllo_tipo_potenziometro = AppState.DisplayState.DisplayForms(finestra).GetPotentiometerControl(infocontrol.MyKeyInCollection, dontaddnew)

                        ' The linked table is marked as not correctly loaded before the
                        ' calibration window is refreshed for this control.
                        pcontrollo_tipo_potenziometro_completo.TabellaCollegatacaricataCorrettamente = False

                        Access.PotentiometerCalibrationModule.RefreshCalibrationWindow(False, infocontrol, CShort(1100), False, False)

                        ' This copies CorrectionTypeDaDDBReadOnly from the control back to the
                        ' form window, the reverse of the single-selection copy. The form window
                        ' ends up holding the control's value even when that copy did not run.
                        DisplayControl.DisplayWindowManager.CurrentWindow.CorrectionTypeDaDDBReadOnly = infocontrol.CorrectionTypeDaDDBReadOnly
                    End If

                    'adesso effettuiamo  un redrawID update
                    AppState.DisplayState.DisplayForms(finestra).PlaceControl(True, infocontrol, -1, False, True, False, False)

                    ' The redo state is pushed after PlaceControl, so it records the control as
                    ' re-placed with all its changes.
                    AppState.DisplayState.DisplayForms(finestra).PushRedoState(infocontrol) 'aggiorna commandsize no funzioni sotto
                    ' The window is marked modified as soon as one selected control is processed,
                    ' whether or not any of its properties actually differed.
                    AppState.DisplayState.DisplayForms(finestra).DataModified = True
                    OneOrMoreControlsUpdated = True


                End If
            Next
        End If

        ' The selection is refreshed only when a control was processed. The calls that follow run
        ' on every call, including when _modified was False.
        If OneOrMoreControlsUpdated Then AppState.DisplayState.DisplayForms(finestra).RefreshSelection(1, False)
        ControlConfiguration.CalibrationWindowLoader.RefreshCommunicationSlots(finestra)
        ControlConfiguration.CalibrationWindowLoader.RedrawWindow(finestra)
        AppState.DisplayState.DisplayForms(finestra).RefreshStatus(False)
        ' The refresh by name uses the form window's base value, the same one the database block
        ' above may have copied into the selected controls.
        AppState.DisplayState.DisplayForms(finestra).RefreshControlsByName(DisplayControl.DisplayWindowManager.CurrentWindow.DbMisBasePuro_get(), False)
        ' A reconnection is requested only after the window has been reloaded, redrawn and
        ' refreshed, and the learn state is refreshed last of all.
        DeviceLink.DeviceLinkModule.ReconnectIfNeeded()

        ControlConfiguration.CalibrationWindowLoader.RefreshLearnState()
    End Sub

End Class
End Namespace
