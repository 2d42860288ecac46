Imports LandaVik.StringModule
Imports DisplayControl.DisplayWindowManager
Imports App.Devices.MdiController

Namespace MelriZa
Partial Public Class FrmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    'La variabile _valueColumnIndex mantiene il valore dell'ultima colonna utilizzata (destra)

    '----------------------------------------------------------------------------------------------------------------------------------------------------
    'Controlli disabilitabili qualora il Canale non esistesse o fosse passivo
    '.................................................................................
    'Dati ASCII
    Sub Verifica_Dtb()
        ' Every routine starts with this check. A disabled row means the property is neither read
        ' nor written.
        If Not EnabledRow(GeneralGrid, 0) Then Exit Sub                    'esci qualora riga "Dtb.." fosse disabilitata

        ' An empty Dtb cell leaves the data source as it is.
        If Not CStr(GeneralGrid.Rows(0).Cells(_valueColumnIndex).Value) = "" Then                       'La scrittura nella cella senza tag deve avvenire nelle routine
            Dim value1$ = CurrentWindow.DbMisCompleto_get()
            Dim value2$ = DeviceXmlStore.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(CStr(GeneralGrid.Rows(0).Cells(_valueColumnIndex).Value))
            ' The comparison ignores letter case, so paths differing only in case are not a
            ' change.
            If Not UCase(value1).Equals(UCase(value2)) Then
                Dim ForF, ForMd, ForDd As String
                ForF = "" : ForMd = "" : ForDd = ""
                ' The same device ID is resolved again and split into the three parts that
                ' DbMis_set takes.
                DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM(DeviceXmlStore.GetDevice_SPECIFICDEVICE_OR_MAINDEVICE_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(CStr(GeneralGrid.Rows(0).Cells(_valueColumnIndex).Value)), ForF, ForMd, ForDd)
                CurrentWindow.DbMis_set(ForF, ForMd, ForDd)
                _modified = True                 'segnala che il dispositivo è stato modificato
            End If
        End If
    End Sub

    '............................................................................
    'Channel
    Sub Verifica_Channel()
        If Not EnabledRow(GeneralGrid, 1) Then Exit Sub                    'esci qualora riga "Channel" fosse disabilitata

        ' The channel is compared with the cell's Tag, not with the text shown, so the Tag must
        ' hold the FactoryName for a change to be seen.
        If StrComp(CurrentWindow.VarAddressAndSize.VarSource.FactoryName, CStr(GeneralGrid.Rows(1).Cells(_valueColumnIndex).Tag)) <> 0 Then
            CurrentWindow.VarAddressAndSize.VarSource.FactoryName = CStr(GeneralGrid.Rows(1).Cells(_valueColumnIndex).Tag)
            _modified = True                 'segnala che il dispositivo è stato modificato
        End If
    End Sub

    '............................................................................
    'Gauge Red Ranges
    Sub Verifica_GaugeRedRanges()
        If Not EnabledRow(_gaugeGrid, 4) Then Exit Sub   'esci qualora riga "Red Ranges:" fosse disabilitata

        Dim TextValue$
        ' An empty cell counts as an empty range string.
        If _gaugeGrid.Rows(4).Cells(_valueColumnIndex).Value Is Nothing Then TextValue = "" Else TextValue = CStr(_gaugeGrid.Rows(4).Cells(_valueColumnIndex).Value)
        ' The range array is first created from an empty string, so the Equals call below never
        ' runs on Nothing.
        If CurrentWindow.RedAlertRangesValuesArray Is Nothing Then CurrentWindow.SetRedAlertRangeValuesFromString("")
        If Not CurrentWindow.RedAlertRangesValuesArray.Equals(TextValue) Then
            CurrentWindow.SetRedAlertRangeValuesFromString(TextValue)
            _modified = True                 'segnala che il dispositivo è stato modificato
        End If
    End Sub

    '............................................................................
    'Gauge Yellow Ranges
    Sub Verifica_GaugeYellowRanges()
        If Not EnabledRow(_gaugeGrid, 5) Then Exit Sub   'esci qualora riga "Yellow Ranges:" fosse disabilitata

        Dim TextValue$
        If _gaugeGrid.Rows(5).Cells(_valueColumnIndex).Value Is Nothing Then TextValue = "" Else TextValue = CStr(_gaugeGrid.Rows(5).Cells(_valueColumnIndex).Value)
        If CurrentWindow.YellowAlertRangesValuesArray Is Nothing Then CurrentWindow.SetYellowAlertRangeValuesFromString("")
        If Not CurrentWindow.YellowAlertRangesValuesArray.Equals(TextValue) Then
            CurrentWindow.SetYellowAlertRangeValuesFromString(TextValue)
            _modified = True                 'segnala che il dispositivo è stato modificato
        End If
    End Sub

    '............................................................................
    'Gauge Ok Ranges
    Sub Verifica_GaugeOkRanges()
        If Not EnabledRow(_gaugeGrid, 6) Then Exit Sub   'esci qualora riga "Ok Ranges:" fosse disabilitata

        Dim TextValue$
        If _gaugeGrid.Rows(6).Cells(_valueColumnIndex).Value Is Nothing Then TextValue = "" Else TextValue = CStr(_gaugeGrid.Rows(6).Cells(_valueColumnIndex).Value)
        If CurrentWindow.OkRangesValuesArray Is Nothing Then CurrentWindow.SetOkRangeValuesFromString("")
        If Not CurrentWindow.OkRangesValuesArray.Equals(TextValue) Then
            CurrentWindow.SetOkRangeValuesFromString(TextValue)
            _modified = True                 'segnala che il dispositivo è stato modificato
        End If
    End Sub

    '............................................................................
    'Custom Title
    Sub Verifica_CustomTitle()
        If Not EnabledRow(GeneralGrid, 8) Then Exit Sub   'esci qualora riga "Custom Title:" fosse disabilitata

        Dim TextValue$
        If GeneralGrid.Rows(8).Cells(_valueColumnIndex).Value Is Nothing Then TextValue = "" Else TextValue = CStr(GeneralGrid.Rows(8).Cells(_valueColumnIndex).Value)
        ' CustomTitle must not be Nothing before Equals is called on it.
        If CurrentWindow.CustomTitle Is Nothing Then CurrentWindow.CustomTitle = ""
        If Not CurrentWindow.CustomTitle.Equals(TextValue) Then
            ' Title, description, font, positions and conversion type changes all zero the three
            ' cached widths, since each can change the text layout.
            CurrentWindow.CustomTitle = TextValue
            CurrentWindow.LarghezzaTesto1 = 0            'Ricorda di settare 0 onde forzare il ricalcolo
            CurrentWindow.LarghezzaTesto2 = 0            'Ricorda di settare 0 onde forzare il ricalcolo
            CurrentWindow.LarghezzaTestoV = 0            'Ricorda di settare 0 onde forzare il ricalcolo
            _modified = True                 'segnala che il dispositivo è stato modificato
        End If
    End Sub

    '............................................................................
    'Custom Description
    Sub Verifica_CustomDescription()
        If Not EnabledRow(GeneralGrid, 10) Then Exit Sub   'esci qualora riga "Custom Description:" fosse disabilitata

        Dim TextValue$
        If GeneralGrid.Rows(10).Cells(_valueColumnIndex).Value Is Nothing Then TextValue = "" Else TextValue = CStr(GeneralGrid.Rows(10).Cells(_valueColumnIndex).Value)
        If CurrentWindow.CustomDescription Is Nothing Then CurrentWindow.CustomDescription = ""
        If Not CurrentWindow.CustomDescription.Equals(TextValue) Then
            CurrentWindow.CustomDescription = TextValue
            CurrentWindow.LarghezzaTesto1 = 0            'Ricorda di settare 0 onde forzare il ricalcolo
            CurrentWindow.LarghezzaTesto2 = 0            'Ricorda di settare 0 onde forzare il ricalcolo
            CurrentWindow.LarghezzaTestoV = 0            'Ricorda di settare 0 onde forzare il ricalcolo
            _modified = True                 'segnala che il dispositivo è stato modificato
        End If
    End Sub

    '----------------------------------------------------------------------------------------------------------------------------------------------------
    'Controlli per un dispositivo QUALSIASI

    '............................................................................
    'Custom Value forecolor
    Sub Verifica_ValueForeColor()
        If Not EnabledRow(ColorGrid, 3) Then Exit Sub   'esci qualora riga "ForeColor Value:" fosse disabilitata
        'Usa grafica...

        Dim tmpcolor As Integer
        ' The colour is read from the cell's background, not its Value. RGB packs it as red +
        ' green*256 + blue*65536, so R=255, G=128, B=0 gives 33023. Alpha is dropped, so only the
        ' three channels take part in the comparison below.
        tmpcolor = RGB(ColorGrid.Rows(3).Cells(_valueColumnIndex).Style.BackColor.R, ColorGrid.Rows(3).Cells(_valueColumnIndex).Style.BackColor.G, ColorGrid.Rows(3).Cells(_valueColumnIndex).Style.BackColor.B)
        If Not CurrentWindow.CustomValueForecolor.Equals(tmpcolor) Then
            CurrentWindow.CustomValueForecolor = tmpcolor
            _modified = True                 'segnala che il dispositivo è stato modificato
        End If
    End Sub

    '............................................................................
    'Custom Value BackColor
    Sub Verifica_ValueBackColor()
        If Not EnabledRow(ColorGrid, 5) Then Exit Sub   'esci qualora riga "BackColor Value:" fosse disabilitata
        'Usa grafica...

        Dim tmpcolor As Integer
        tmpcolor = RGB(ColorGrid.Rows(5).Cells(_valueColumnIndex).Style.BackColor.R, ColorGrid.Rows(5).Cells(_valueColumnIndex).Style.BackColor.G, ColorGrid.Rows(5).Cells(_valueColumnIndex).Style.BackColor.B)
        If Not CurrentWindow.CustomValueBackcolor.Equals(tmpcolor) Then
            CurrentWindow.CustomValueBackcolor = tmpcolor
            _modified = True                 'segnala che il dispositivo è stato modificato
        End If
    End Sub

    '............................................................................
    'Custom Title ForeColor
    Sub Verifica_TitleForeColor()
        If Not EnabledRow(ColorGrid, 7) Then Exit Sub   'esci qualora riga "ForeColor Title:" fosse disabilitata
        'Usa grafica...

        Dim tmpcolor As Integer
        tmpcolor = RGB(ColorGrid.Rows(7).Cells(_valueColumnIndex).Style.BackColor.R, ColorGrid.Rows(7).Cells(_valueColumnIndex).Style.BackColor.G, ColorGrid.Rows(7).Cells(_valueColumnIndex).Style.BackColor.B)
        If Not CurrentWindow.CustomTitleForeColor.Equals(tmpcolor) Then
            CurrentWindow.CustomTitleForeColor = tmpcolor
            _modified = True                 'segnala che il dispositivo è stato modificato
        End If
    End Sub

    '............................................................................
    'Custom Title BackColor
    Sub Verifica_TitleBackColor()
        If Not EnabledRow(ColorGrid, 9) Then Exit Sub   'esci qualora riga "BackColor Title:" fosse disabilitata
        'Usa grafica...

        Dim tmpcolor As Integer
        tmpcolor = RGB(ColorGrid.Rows(9).Cells(_valueColumnIndex).Style.BackColor.R, ColorGrid.Rows(9).Cells(_valueColumnIndex).Style.BackColor.G, ColorGrid.Rows(9).Cells(_valueColumnIndex).Style.BackColor.B)
        If Not CurrentWindow.CustomTitleBackColor.Equals(tmpcolor) Then
            CurrentWindow.CustomTitleBackColor = tmpcolor
            _modified = True                 'segnala che il dispositivo è stato modificato
        End If
    End Sub

    '............................................................................
    'Verifica se uno dei font dei controlli è stato modificato
    Function Verifica_CustomFont() As Boolean
        ' Returns True only when a new font has been written. A disabled row, ColumnFlags(1) set
        ' to True, or a Tag holding Nothing all return False.
        Verifica_CustomFont = False
        If Not EnabledRow(ColorGrid, 1) Then Exit Function   'esci qualora riga "Font Value:" fosse disabilitata
        'Usa grafica...

        If Not ColumnFlags(1) Then                      'i font dei dispositivi con ColumnFlags(1) = False vengono caricati qui


            ' The font lives in the cell's Tag, not in its Value. CType throws if the Tag holds
            ' anything other than a Font or Nothing.
            Dim res As Font = CType(ColorGrid.Rows(1).Cells(_valueColumnIndex).Tag, Font)
            If Not res Is Nothing Then
                Dim trovato As Boolean = False
                ' A window with no font yet always takes the one from the grid.
                If CurrentWindow.ControlFont Is Nothing Then
                    trovato = True
                Else
                    ' Font.Equals compares family, size, style, unit and GDI character set, not
                    ' the instance, so picking an equal font again is not a change.
                    If Not CurrentWindow.ControlFont.Equals(res) Then trovato = True
                End If

                If trovato Then
                    CurrentWindow.ControlFont = res
                    CurrentWindow.LarghezzaTesto1 = 0            'Ricorda di settare 0 onde forzare il ricalcolo
                    CurrentWindow.LarghezzaTesto2 = 0            'Ricorda di settare 0 onde forzare il ricalcolo
                    CurrentWindow.LarghezzaTestoV = 0            'Ricorda di settare 0 onde forzare il ricalcolo
                    _modified = True                 'segnala che il dispositivo è stato modificato
                    Return True
                End If
            End If
        End If
    End Function

    '............................................................................
    'Custom Title Position
    Sub Verifica_CustomTitlePosition()
        If Not EnabledRow(ColorGrid, 11) Then Exit Sub   'esci qualora riga "Title Position:" fosse disabilitata
        'Usa grafica...

        Dim IndiceTab As Short
        Select Case CStr(ColorGrid.Rows(11).Cells(_valueColumnIndex).Value)
            ' The index follows the item's position in the combo list, not its text, so reordering
            ' the items changes what is stored.
            Case CStr(CType(ColorGrid.Rows(11).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(0))  '"Left"
                IndiceTab = 0
            Case CStr(CType(ColorGrid.Rows(11).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(1))  '"Center"
                IndiceTab = 1
            Case Else   '"Right"
                IndiceTab = 2
        End Select


        ' The cell has already been read at this point. With ColumnFlags(11) True nothing is
        ' written and _modified is left as it is.
        If ColumnFlags(11) Then Exit Sub                    'i font dei dispositivi con ColumnFlags(11) = False vengono caricati qui
        If Not CurrentWindow.CustomTitlePosition.Equals(IndiceTab) Then
            CurrentWindow.CustomTitlePosition = IndiceTab
            CurrentWindow.LarghezzaTesto1 = 0            'Ricorda di settare 0 onde forzare il ricalcolo
            CurrentWindow.LarghezzaTesto2 = 0            'Ricorda di settare 0 onde forzare il ricalcolo
            CurrentWindow.LarghezzaTestoV = 0            'Ricorda di settare 0 onde forzare il ricalcolo
            _modified = True                 'segnala che il dispositivo è stato modificato
        End If
    End Sub

    '............................................................................
    'User Conversion Type
    '  tipocontrollo=0 : chiamata proveniente da Comando SelectLeftDoubleClick
    '  tipocontrollo=1 : chiamata proveniente da Comando DataGridView_05A_CurrentChanged (da ARC)
    '  tipocontrollo=2 : chiamata proveniente da Comando FrmProp_VerificaDatiModificati
    '  tipocontrollo=3 : chiamata proveniente da Comando UpDate DA ARC
    Function Verifica_CustomConversionType(ByVal tipocontrollo%) As Integer
        ' A disabled row returns 512 without calling GetConversionTypeAndSetFormatProperties, so
        ' callers get 512 in place of a conversion type and none of that call's work is done.
        If Not EnabledRow(ScalingGrid, 10) Then Return 512   'esci qualora riga "Conversion Type" fosse disabilitata

        ' This call runs on every pass where the row is enabled, before the comparison, so it is
        ' not skipped when the type is unchanged. tipocontrollo is passed through as given.
        Dim usertype% = GetConversionTypeAndSetFormatProperties(tipocontrollo)
        If Not CurrentWindow.RepresentationAndControlType.Equals(usertype) Then
            CurrentWindow.RepresentationAndControlType = usertype                    'scrive subito ControlType in formato file delle proprietà
            CurrentWindow.LarghezzaTesto1 = 0            'Ricorda di settare 0 onde forzare il ricalcolo
            CurrentWindow.LarghezzaTesto2 = 0            'Ricorda di settare 0 onde forzare il ricalcolo
            CurrentWindow.LarghezzaTestoV = 0            'Ricorda di settare 0 onde forzare il ricalcolo
            _modified = True                 'segnala che il dispositivo è stato modificato
        End If
        ' The type is returned whether or not it changed.
        Verifica_CustomConversionType = usertype
    End Function

    '............................................................................
    'Custom Auxiliary Text Position
    Sub Verifica_CustomAuxiliaryTextPosition()
        If Not EnabledRow(ColorGrid, 13) Then Exit Sub   'esci qualora riga "Auxiliary Text Position:" fosse disabilitata
        'Usa grafica...

        Dim IndiceTab As Short
        Select Case CStr(ColorGrid.Rows(13).Cells(_valueColumnIndex).Value)
            Case CStr(CType(ColorGrid.Rows(13).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(0))  '"Backward"
                IndiceTab = 0
            Case CStr(CType(ColorGrid.Rows(13).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(1))  '"Forward"
                IndiceTab = 1
            Case Else   '"UpDown"
                IndiceTab = 2
        End Select

        ' With ColumnFlags(13) True nothing is written and _modified is left as it is, even though
        ' the cell was read above.
        If ColumnFlags(13) Then Exit Sub                    'i font dei dispositivi con ColumnFlags(13) = False vengono caricati qui
        If Not CurrentWindow.CustomAuxiliaryTextPosition.Equals(IndiceTab) Then
            CurrentWindow.CustomAuxiliaryTextPosition = IndiceTab
            CurrentWindow.LarghezzaTesto1 = 0            'Ricorda di settare 0 onde forzare il ricalcolo
            CurrentWindow.LarghezzaTesto2 = 0            'Ricorda di settare 0 onde forzare il ricalcolo
            CurrentWindow.LarghezzaTestoV = 0            'Ricorda di settare 0 onde forzare il ricalcolo
            _modified = True                 'segnala che il dispositivo è stato modificato
        End If
    End Sub

    '............................................................................
    'Custom BitSequence
    Sub Verifica_CustomBitSequence()
        If Not EnabledRow(ScalingGrid, 0) Then Exit Sub   'esci qualora riga "BitSequence:" fosse disabilitata

        Dim usertext$
        usertext$ = StringaNonNull(ScalingGrid.Rows(0).Cells(_valueColumnIndex).Value)
        If Not CurrentWindow.BitSequence.Equals(usertext) Then
            If ScalingGrid.Rows(0).Cells(_valueColumnIndex).Value Is Nothing Then
                CurrentWindow.BitSequence = ""
            Else
                CurrentWindow.BitSequence = StringaNonNull(ScalingGrid.Rows(0).Cells(_valueColumnIndex).Value)
            End If

            ' A BitSequence change resets only LarghezzaTesto1, unlike the other text changes,
            ' which reset all three widths.
            CurrentWindow.LarghezzaTesto1 = 0
            _modified = True                 'segnala che il dispositivo è stato modificato
        End If

    End Sub

    '............................................................................
    'Custom Gain   1
    Sub Verifica_CustomGain1()
        If Not EnabledRow(ScalingGrid, 2) Then Exit Sub   'esci qualora riga "Gain:" fosse disabilitata

        ' Val always reads "." as the decimal separator, whatever the culture, and stops at the
        ' first character it cannot parse: "2.5x" gives 2.5 and "x" gives 0. The same parsed
        ' number feeds the comparison, the stored gain and the text written back.
        If Not CurrentWindow.CustomScaling.G1.Equals(Val(ScalingGrid.Rows(2).Cells(_valueColumnIndex).Value)) Then
            CurrentWindow.CustomScaling.SetG1(Val(ScalingGrid.Rows(2).Cells(_valueColumnIndex).Value))
            _modified = True                 'segnala che il dispositivo è stato modificato
        End If

        ' The cell is rewritten only when its text differs from the formatted number, so after
        ' this pass the grid shows the value that was stored, not what was typed. This runs after
        ' the store and never touches _modified.
        If Not NUM_to_STRINGA_decimali_significativi(Val(ScalingGrid.Rows(2).Cells(_valueColumnIndex).Value), 10, ".") = CStr(ScalingGrid.Rows(2).Cells(_valueColumnIndex).Value) Then
            ScalingGrid.Rows(2).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(Val(ScalingGrid.Rows(2).Cells(_valueColumnIndex).Value), 10, ".")
        End If
    End Sub

    '............................................................................
    'Custom Gain   2
    Sub Verifica_CustomGain2()
        If Not EnabledRow(ScalingGrid, 6) Then Exit Sub   'esci qualora riga "Gain2:" fosse disabilitata

        ' Gain2 uses the same parsing and write-back as Gain.
        If Not CurrentWindow.CustomScaling.G2.Equals(Val(ScalingGrid.Rows(6).Cells(_valueColumnIndex).Value)) Then
            CurrentWindow.CustomScaling.SetG2(Val(ScalingGrid.Rows(6).Cells(_valueColumnIndex).Value))
            _modified = True                 'segnala che il dispositivo è stato modificato
        End If

        If Not NUM_to_STRINGA_decimali_significativi(Val(ScalingGrid.Rows(6).Cells(_valueColumnIndex).Value), 10, ".") = CStr(ScalingGrid.Rows(6).Cells(_valueColumnIndex).Value) Then
            ScalingGrid.Rows(6).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(Val(ScalingGrid.Rows(6).Cells(_valueColumnIndex).Value), 10, ".")
        End If
    End Sub

    '............................................................................
    'Custom Offset 1
    Sub Verifica_CustomOffset1()
        If Not EnabledRow(ScalingGrid, 4) Then Exit Sub   'esci qualora riga "Offset:" fosse disabilitata

        ' Offset uses the same parsing and write-back as Gain.
        If Not CurrentWindow.CustomScaling.O1.Equals(Val(ScalingGrid.Rows(4).Cells(_valueColumnIndex).Value)) Then
            CurrentWindow.CustomScaling.SetO1(Val(ScalingGrid.Rows(4).Cells(_valueColumnIndex).Value))
            _modified = True                 'segnala che il dispositivo è stato modificato
        End If
        '----------------------------------------------------------------------------------------------------------------------------------------------
        If Not NUM_to_STRINGA_decimali_significativi(Val(ScalingGrid.Rows(4).Cells(_valueColumnIndex).Value), 10, ".") = CStr(ScalingGrid.Rows(4).Cells(_valueColumnIndex).Value) Then
            ScalingGrid.Rows(4).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(Val(ScalingGrid.Rows(4).Cells(_valueColumnIndex).Value), 10, ".")
        End If
    End Sub

    '............................................................................
    'Custom Offset 2
    Sub Verifica_CustomOffset2()
        If Not EnabledRow(ScalingGrid, 8) Then Exit Sub   'esci qualora riga "Offset2:" fosse disabilitata

        If Not CurrentWindow.CustomScaling.O2.Equals(Val(ScalingGrid.Rows(8).Cells(_valueColumnIndex).Value)) Then
            CurrentWindow.CustomScaling.SetO2(Val(ScalingGrid.Rows(8).Cells(_valueColumnIndex).Value))
            _modified = True                 'segnala che il dispositivo è stato modificato
        End If
        '----------------------------------------------------------------------------------------------------------------------------------------------

        If Not NUM_to_STRINGA_decimali_significativi(Val(ScalingGrid.Rows(8).Cells(_valueColumnIndex).Value), 10, ".") = CStr(ScalingGrid.Rows(8).Cells(_valueColumnIndex).Value) Then
            ScalingGrid.Rows(8).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(Val(ScalingGrid.Rows(8).Cells(_valueColumnIndex).Value), 10, ".")
        End If
    End Sub

End Class

End Namespace
