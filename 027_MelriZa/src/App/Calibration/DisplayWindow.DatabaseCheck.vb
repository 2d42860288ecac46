' Checks calibration-window controls against the device's channel database and keeps their address
' titles and visual style up to date. CheckControlAgainstDatabase looks up the channel row for a
' control, either by symbolic name or by table index. It copies that row's title, scaling, limits,
' unit, format and sizes into the control's Dtb* fields. It then sets CondizioneRispettoADatabase
' to 0, 1 or 2, depending on how the lookup and the comparison with the control's Custom* values
' turned out. UpdateAddressTitle rebuilds the hex address title of memory controls and re-places
' any control whose title changed. RefreshControlsByName runs it over the window's control cache
' and refreshes the layout afterwards when a selected control changed.
Namespace App.Calibration
Partial Friend Class DisplayWindow
    ''' <summary>
    ''' Receives the control ByRef and writes its results into it. Every exit path leaves
    ''' CondizioneRispettoADatabase at 0 unless a lookup ran, so callers can read the field after
    ''' any call.
    ''' </summary>
    Public Sub CheckControlAgainstDatabase(ByRef b As VallaLin.CtrlWinClass)

        ' ripristinatore per il print and on resize algoritm
        b.CondizioneRispettoADatabase = 0
        ' The reset above happens before this exit, so a control with no measure name, or with the
        ' "*" name, always ends with condition 0. Because Or does not short-circuit, both Trim
        ' calls are evaluated.
        If Trim(b.DbMisCompleto_get) = "" Or Trim(b.DbMisCompleto_get) = "*" Then
            Exit Sub
        End If
        Select Case b.tipo
            ' These type codes are never checked against the database and keep condition 0.
            Case 1, 103 To 105, 123 To 125
                Exit Sub
        End Select

        ' Selects the database for this measure in the form state, using the full measure name.
        ' This runs before any of the table and view reads below, which all go through that form
        ' state.
        AppState.DisplayState.FormStates(WindowIndex).SetCurrentDtb(App.Devices.MdiController.ActiveChildForm, App.Devices.MdiController.RemoteDeviceManager, b.DbMisCompleto_get, App.Devices.MdiController.DeviceXmlStore)
        ' And binds tighter than Or here. The block runs only for an ELF-oriented device with a
        ' symbolic address, or for a non-ELF device with a table address. Every other pairing
        ' skips the lookup and leaves condition 0.
        If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(b.DbMisBasePuro_get).ElfOriented And b.VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.ECTAddressSymbolic Or _
            (Not (App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(b.DbMisBasePuro_get).ElfOriented) And b.VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.ECTAddressTable) Then
            Dim m_indice_riga_trovata() As System.Data.DataRowView
            Dim Tabella_Canali As System.Data.DataTable
            Dim existElfVarType As Boolean
            Dim existValidated As Boolean
            Dim existOpen As Boolean
            Dim RowView_channels As System.Data.DataView
            Dim Filter As String
            Dim SearchString As String

            ' The three optional columns are probed once, so the filters below only mention
            ' columns that actually exist. Referencing a missing column in a RowFilter would raise
            ' an error.
            Tabella_Canali = AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("Channels")
            If Not Tabella_Canali Is Nothing Then
                existElfVarType = Tabella_Canali.Columns.Contains("ELFVarType")
                existValidated = Tabella_Canali.Columns.Contains("Validated")
                existOpen = Tabella_Canali.Columns.Contains("Open")
            End If

            ' The channel view is chosen by the same ElfOriented flag, so the ELF and non-ELF
            ' branches filter different base views.
            RowView_channels = AppState.DisplayState.FormStates(b.windowindex).CurrentChannelBaseView(App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(b.DbMisBasePuro_get).ElfOriented)

            ' Starts from an empty array, so UBound is -1 and the match count is 0 unless FindRows
            ' replaces it.
            ReDim m_indice_riga_trovata(-1) 'destroy

            If Not Tabella_Canali Is Nothing Then
                If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(b.DbMisBasePuro_get).ElfOriented Then
                    If b.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then 'legge potenziometro
                        ' Single quotes in the name are doubled for the filter literal, so A'B
                        ' becomes 'A''B'. Potentiometer controls accept only rows with an odd
                        ' Type, and every other control accepts only an even Type.
                        Filter = "(FactoryName = '" & Replace(b.VarAddressAndSize.VarSource.FactoryName, "'", "''") & "') AND (Type % 2 = 1)"
                    Else
                        Filter = "(FactoryName = '" & Replace(b.VarAddressAndSize.VarSource.FactoryName, "'", "''") & "') AND ((Type % 2 = 0))"
                    End If
                    If existValidated Then Filter = Filter & " AND (Validated=true)"
                    If existOpen Then
                        ' The Open restriction is added only when the column exists and the
                        ' database is flagged as encrypted. Otherwise rows are not filtered by
                        ' Open at all.
                        If AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted Then
                            Filter = Filter & " AND (Open = True)"
                        End If
                    End If
                    RowView_channels.RowFilter = Filter
                    ' FindRows searches on the view's sort key, so sorting by FactoryName is what
                    ' makes the FindRows call below match on the name.
                    RowView_channels.Sort = "FactoryName"

                    SearchString = b.VarAddressAndSize.VarSource.FactoryName
                    m_indice_riga_trovata = RowView_channels.FindRows(SearchString)
                    ' Receives the found rows together with the name and the ELF flag. The count
                    ' tested below is taken from the array after this call.
                    GallaNor.CommonModuleAC.RiduciRigheInBaseACase2(m_indice_riga_trovata, "FactoryName", b.VarAddressAndSize.VarSource.FactoryName, App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(b.DbMisBasePuro_get).ElfOriented)
                Else
                    'in caso la device non sia elf, cerca per indirizzo
                    Filter = "TabAdr = " & Str(b.VarAddressAndSize.VarSource.StaticTableIndex)
                    If existOpen Then
                        If AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted Then
                            Filter = Filter & " AND (Open = True)"
                        End If
                    End If
                    ' Str gives a leading blank for non-negative numbers, so index 12 yields
                    ' "TabAdr =  12". The view is then sorted by TabAdr, so FindRows searches on
                    ' that column.
                    RowView_channels.RowFilter = Filter
                    RowView_channels.Sort = "TabAdr"

                    SearchString = Str(b.VarAddressAndSize.VarSource.StaticTableIndex)
                    m_indice_riga_trovata = RowView_channels.FindRows(SearchString)
                End If
                ' Dispatches on how many rows matched. One row is a unique match. Zero rows gives
                ' condition 2. Two or more rows still copy the first row but also give condition
                ' 2.
                Select Case UBound(m_indice_riga_trovata) + 1
                    Case 1

                        ' The factory name is overwritten from the row, so on the table-address
                        ' path the control also takes its symbolic name from the database.
                        b.VarAddressAndSize.VarSource.FactoryName = m_indice_riga_trovata(0)("FactoryName")
                        ' Reads the language columns VarNameL0/DescL0 and VarNameL1/DescL1.
                        ' Trim(Str(0)) strips the leading blank so the column name has none.
                        b.DtbTitle(0) = m_indice_riga_trovata(0)("VarNameL" & Trim(Str(0)))
                        b.DtbDescription(0) = m_indice_riga_trovata(0)("DescL" & Trim(Str(0)))
                        b.DtbTitle(1) = m_indice_riga_trovata(0)("VarNameL" & Trim(Str(1)))
                        b.DtbDescription(1) = m_indice_riga_trovata(0)("DescL" & Trim(Str(1)))

                        ' Starts from a fixed default converter, which GetScalingParameters fills
                        ' from the CalibrationScalings row linked through Channel_ScalingID.
                        Dim myScaleConverter As New GallaNor.ScaleConverter(0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0)
                        GallaNor.EvneZa.GetScalingParameters(m_indice_riga_trovata(0), AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("CalibrationScalings"), "Channel_ScalingID", myScaleConverter)
                        ' Stores a clone instead of the local converter.
                        b.DtbScaling = CType(myScaleConverter.Clone(), GallaNor.ScaleConverter)
                        ' MinGraph and MaxGraph are optional. A DBNull leaves the control's
                        ' previous limit unchanged instead of resetting it.
                        If Not IsDBNull(m_indice_riga_trovata(0)("MinGraph")) Then
                            b.DtbLimMinimum_ING_scaled = Val(m_indice_riga_trovata(0)("MinGraph"))
                        End If
                        If Not IsDBNull(m_indice_riga_trovata(0)("MaxGraph")) Then
                            b.DtbLimMaximum_ING_scaled = Val(m_indice_riga_trovata(0)("MaxGraph"))
                        End If
                        b.DtbAuxiliaryText = Trim(m_indice_riga_trovata(0)("Unit"))
                        ' Type 1 is stored as 0 right after the assignment, so the signedness
                        ' comparison below sees 0 for such rows.
                        b.DtbRepresentationAndControlType = m_indice_riga_trovata(0)("Type")
                        'tipo=1 misura semplice --> h17
                        If b.DtbRepresentationAndControlType = 1 Then b.DtbRepresentationAndControlType = 0

                        ' Without an ELFVarType column the type defaults to 0.
                        If existElfVarType Then
                            b.DtbELFVarType = m_indice_riga_trovata(0)("ELFVarType")
                        Else

                            b.DtbELFVarType = 0
                        End If


                        'carica da db formater
                        'non viene verificata --> se b.DtbElfVarType= eFixVar and EF2_isFormatBased --> Identificatori
                        'non viene verificata --> se  Formatter è vuoto e (Elfvar holdedint or Elfvar holded long or elgvar nofixvarchar(strlen(b.DtbELFVarType) ---> errore)
                        '==>il formatter viene controllato da chi lo usa!!!
                        b.DtbFormat = m_indice_riga_trovata(0)("Format")
                        'assegna n.canale utile per leggere nodo lungo xml
                        b.DtbChannelIndex = m_indice_riga_trovata(0)("TabAdr")

                        ' NByte becomes the designed size for ELF devices. For controls other than
                        ' MEM and MEMDUMP it also becomes the custom size, set inside the Select
                        ' below.
                        b.DtbNByte = m_indice_riga_trovata(0)("NByte")

                        If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(b.DbMisBasePuro_get).ElfOriented Then
                            b.VarAddressAndSize.VarSource.VariableDesignedSize(AppState.DisplayState.IsTooltipShown) = b.DtbNByte
                        End If

                        ' Default and WriteDefaultValueIfDisabled are read in both branches but
                        ' compared only for potentiometers. A missing WriteDefaultValueIfDisabled
                        ' column counts as False, which becomes 0.
                        b.DtbDatoDefaultInBinario_positivo = m_indice_riga_trovata(0)("Default")
                        b.DtbPotSpedDefaultSeDisab = GallaNor.MathModule.BoolToInt01(LandaVik.DataSetUtilitiesModule.BoolFieldIfExists(m_indice_riga_trovata(0), "WriteDefaultValueIfDisabled", False))
                        'VERIFICA DISPONIBILITA RISPETTO DB


                        Select Case b.tipo
                            ' MEM and MEMDUMP controls take the database values but are never
                            ' compared, so a unique match leaves them at condition 0.
                            Case CtrlTypeEnum.CTRL_TIPO_MEM, CtrlTypeEnum.CTRL_TIPO_MEMDUMP
                                ' lunghezza su memoria non controllabile per il write
                            Case CtrlTypeEnum.CTRL_TIPO_POT
                                ' titolo,range e textauxiliary non verificato per il write... comunque non cambia il layout
                                If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(b.DbMisBasePuro_get).ElfOriented Then
                                    b.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown) = b.DtbNByte
                                End If
                                ' Condition 1 is set when any of these differs from the Custom*
                                ' value: scaling, unit text (compared trimmed and
                                ' case-insensitively), signedness of the type, binary default, or
                                ' the write-default-if-disabled flag.
                                If Not b.DtbScaling.IsEqual(b.CustomScaling) Or Trim(UCase(b.DtbAuxiliaryText)) <> Trim(UCase(b.CustomAuxiliaryText)) Or GallaNor.EvneZa.IsSigned(b.DtbRepresentationAndControlType) <> GallaNor.EvneZa.IsSigned(b.RepresentationAndControlType) Or b.DtbDatoDefaultInBinario_positivo <> b.CustomDatoDefaultInBinario_positivo Or b.DtbPotSpedDefaultSeDisab <> b.CustomPotSpedDefaultSeDisab Then b.CondizioneRispettoADatabase = 1 'in caso di small variation 


                            ' Other control types compare only scaling, unit text and signedness.
                            ' Default values do not affect their condition.
                            Case Else
                                If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(b.DbMisBasePuro_get).ElfOriented Then
                                    b.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown) = b.DtbNByte
                                End If

                                If Not b.DtbScaling.IsEqual(b.CustomScaling) Or Trim(UCase(b.DtbAuxiliaryText)) <> Trim(UCase(b.CustomAuxiliaryText)) Or GallaNor.EvneZa.IsSigned(b.DtbRepresentationAndControlType) <> GallaNor.EvneZa.IsSigned(b.RepresentationAndControlType) Then b.CondizioneRispettoADatabase = 1
                        End Select


                    ' No row matched, so the control is marked 2 and its Dtb* fields keep whatever
                    ' they held before.
                    Case 0
                        b.CondizioneRispettoADatabase = 2
                    ' Several rows matched. The first row's values are still copied so the control
                    ' has usable data, but the result counts as not unique.
                    Case Else

                        b.VarAddressAndSize.VarSource.FactoryName = m_indice_riga_trovata(0)("FactoryName")
                        b.DtbTitle(0) = m_indice_riga_trovata(0)("VarNameL" & Trim(Str(0)))
                        b.DtbDescription(0) = m_indice_riga_trovata(0)("DescL" & Trim(Str(0)))
                        b.DtbTitle(1) = m_indice_riga_trovata(0)("VarNameL" & Trim(Str(1)))
                        b.DtbDescription(1) = m_indice_riga_trovata(0)("DescL" & Trim(Str(1)))


                        Dim myScaleConverter As New GallaNor.ScaleConverter(0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0)
                        GallaNor.EvneZa.GetScalingParameters(m_indice_riga_trovata(0), AppState.DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("CalibrationScalings"), "Channel_ScalingID", myScaleConverter)
                        b.DtbScaling = CType(myScaleConverter.Clone(), GallaNor.ScaleConverter)
                        If Not IsDBNull(m_indice_riga_trovata(0)("MinGraph")) Then
                            b.DtbLimMinimum_ING_scaled = Val(m_indice_riga_trovata(0)("MinGraph"))
                        End If
                        If Not IsDBNull(m_indice_riga_trovata(0)("MaxGraph")) Then
                            b.DtbLimMaximum_ING_scaled = Val(m_indice_riga_trovata(0)("MaxGraph"))
                        End If
                        b.DtbAuxiliaryText = Trim(m_indice_riga_trovata(0)("Unit"))
                        b.DtbRepresentationAndControlType = m_indice_riga_trovata(0)("Type")

                        If b.DtbRepresentationAndControlType = 1 Then b.DtbRepresentationAndControlType = 0

                        If existElfVarType Then
                            b.DtbELFVarType = m_indice_riga_trovata(0)("ELFVarType")
                        Else

                            b.DtbELFVarType = 0
                        End If


                        'carica da db formater
                        'non viene verificata --> se b.DtbElfVarType= eFixVar and EF2_isFormatBased --> Identificatori
                        'non viene verificata --> se  Formatter è vuoto e (Elfvar holdedint or Elfvar holded long or elgvar nofixvarchar(strlen(b.DtbELFVarType) ---> errore)
                        '==>il formatter viene controllato da chi lo usa!!!
                        b.DtbFormat = m_indice_riga_trovata(0)("Format")
                        'assegna n.canale utile per leggere nodo lungo xml
                        b.DtbChannelIndex = m_indice_riga_trovata(0)("TabAdr")

                        b.DtbNByte = m_indice_riga_trovata(0)("NByte")

                        If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(b.DbMisBasePuro_get).ElfOriented Then
                            ' For ELF devices the address type is forced to symbolic, which the
                            ' unique-match branch does not do.
                            b.VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.ECTAddressSymbolic
                            b.VarAddressAndSize.VarSource.VariableDesignedSize(AppState.DisplayState.IsTooltipShown) = b.DtbNByte
                        End If

                        b.DtbDatoDefaultInBinario_positivo = m_indice_riga_trovata(0)("Default")
                        b.DtbPotSpedDefaultSeDisab = GallaNor.MathModule.BoolToInt01(LandaVik.DataSetUtilitiesModule.BoolFieldIfExists(m_indice_riga_trovata(0), "WriteDefaultValueIfDisabled", False))


                        Select Case b.tipo
                            Case CtrlTypeEnum.CTRL_TIPO_MEM, CtrlTypeEnum.CTRL_TIPO_MEMDUMP
                            Case Else
                                If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(b.DbMisBasePuro_get).ElfOriented Then
                                    b.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown) = b.DtbNByte
                                End If
                        End Select
                        ' Set after the copying, so an ambiguous match ends at 2 whatever the
                        ' copied values are, and no Custom* comparison is made.
                        b.CondizioneRispettoADatabase = 2
                End Select
            End If
        End If
        ' (AlignToDB = False) is False whenever this line runs. Alignment to the database is
        ' therefore switched off exactly when the control ended with condition 2.
        If b.AlignToDB And b.CondizioneRispettoADatabase = 2 Then b.AlignToDB = (b.AlignToDB = False)
    End Sub
    ''' <summary>
    ''' Looks up the on-screen control for b's collection key by its type and applies b's font and
    ''' size ratio. Nothing happens when the lookup reports that the control was not found.
    ''' </summary>
    Public Sub ApplyControlStyle(ByVal b As VallaLin.CtrlWinClass)
        Dim mycontrol As MelriZa.Controllo_tipo_misura
        Dim myControl2 As MelriZa.Controllo_tipo_potenziometro
        Dim myControl3 As MelriZa.Controllo_tipo_memorydump
        Dim myControl4 As MelriZa.Controllo_tipo_led

        Dim Controllo_trovato As Boolean
        Select Case b.tipo
            ' These type codes all map to the measure control, which gets title, value and
            ' auxiliary-text fonts.
            Case 1, 2, 11, 103, 123
                mycontrol = Me.GetMeasureControl(b.MyKeyInCollection, Controllo_trovato)
                If Controllo_trovato Then
                    ' Docked windows scale controls by the form's background ratio. A standalone
                    ' window uses ratio 1, so controls keep their nominal size.
                    If Not (Me.GetChildKind() = ControlConfiguration.CalibrationWindowLoader.WindowResult.Standalone) Then
                        mycontrol.SizeRatio = AppState.DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio
                    Else
                        mycontrol.SizeRatio = 1
                    End If
                    mycontrol.MyTitleFont(b.ControlFont)
                    mycontrol.MyValueFont(b.ControlFont)
                    mycontrol.MyAuxiliaryTextFont(b.ControlFont)
                End If

            ' The memory-dump control takes only a title font.
            Case CtrlTypeEnum.CTRL_TIPO_MEMDUMP
                myControl3 = Me.GetMemoryDumpControl(b.MyKeyInCollection, Controllo_trovato)
                If Controllo_trovato Then
                    If Not (Me.GetChildKind() = ControlConfiguration.CalibrationWindowLoader.WindowResult.Standalone) Then
                        myControl3.SizeRatio = AppState.DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio
                    Else
                        myControl3.SizeRatio = 1
                    End If

                    myControl3.MyTitleFont(b.ControlFont)
                End If
            Case CtrlTypeEnum.CTRL_TIPO_POT
                myControl2 = Me.GetPotentiometerControl(b.MyKeyInCollection, Controllo_trovato)
                If Controllo_trovato Then
                    If Not (Me.GetChildKind() = ControlConfiguration.CalibrationWindowLoader.WindowResult.Standalone) Then
                        myControl2.SizeRatio = AppState.DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio
                    Else
                        myControl2.SizeRatio = 1
                    End If

                    ' Potentiometers also get the font on their side grid, in addition to title
                    ' and value.
                    myControl2.MyTitleFont(b.ControlFont)
                    myControl2.MyValueFont(b.ControlFont)
                    myControl2.SetSideGridFont(b.ControlFont)
                End If
            ' LEDs take only a title font.
            Case CtrlTypeEnum.CTRL_TIPO_LED
                myControl4 = Me.GetLedc(b.MyKeyInCollection, Controllo_trovato)
                If Controllo_trovato Then
                    If Not (Me.GetChildKind() = ControlConfiguration.CalibrationWindowLoader.WindowResult.Standalone) Then
                        myControl4.SizeRatio = AppState.DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio
                    Else
                        myControl4.SizeRatio = 1
                    End If

                    myControl4.MyTitleFont(b.ControlFont)
                End If

        End Select
    End Sub
    ''' <summary>
    ''' Returns the two measured widths through the ByRef arguments, from MeasureTextSize with b's
    ''' control font.
    ''' </summary>
    Private Sub MeasureControlText(ByVal b As VallaLin.CtrlWinClass, ByVal Mystring As String, ByRef lenString1 As Single, ByRef lenstring2 As Single)
        Dim mystring_tagliato As String

        mystring_tagliato = Mystring
        'eliminati i caratteri di controllo per il calcolo della lunghezza reale della stringa
        mystring_tagliato = LandaVik.StringModule.PULISCI_STRINGA(mystring_tagliato, False, False)
        MeasureTextSize(b.ControlFont, mystring_tagliato, lenString1, lenstring2)

    End Sub
    ''' <summary>
    ''' Only memory and memory-dump controls are handled. EseguitoUnSalvataggio is only ever set to
    ''' True here, never cleared, so a caller can pass one flag through many calls and collect the
    ''' result.
    ''' </summary>
    Public Sub UpdateAddressTitle(ByRef b As VallaLin.CtrlWinClass, ByVal LayoutIsonline As Boolean, ByRef EseguitoUnSalvataggio As Boolean)
        Dim Stringa As String
        Dim classe_specifica As Boolean

        ' ricalcola indirizzo variabile
        If Trim(b.DbMisCompleto_get) = "" Then
            ' Only an empty or blank name exits here; unlike CheckControlAgainstDatabase, "*"
            ' still continues.
            Exit Sub
        End If
        Select Case b.tipo
            Case CtrlTypeEnum.CTRL_TIPO_MEM, CtrlTypeEnum.CTRL_TIPO_MEMDUMP
                classe_specifica = ((App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(b.DbMisBasePuro_get).ElfOriented = False) Or (b.VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.ECTAddressTable))
                ' And binds tighter than Or. The address is recomputed whenever the layout is
                ' offline, and when online only if the address is not valid and the variable is
                ' not marked unreadable.
                If Not (LayoutIsonline) Or _
                    (Not b.VarAddressAndSize.AddressIsOk(AppState.DisplayState.IsTooltipShown)) And Not (b.VarAddressAndSize.VarSource.Illeggibile) Then
                    b.VarAddressAndSize.RicalcolaIndirizzoASize(App.Devices.MdiController.ServerNodes(0).ECTCommObj, b.DbMisBasePuro_get, AppState.DisplayState.IsTooltipShown)

                    Select Case b.VarAddressAndSize.VarSource.Type
                        Case LandaVik.LorneNex.AddressType.ECTAddressTable
                            ' Hex gives uppercase digits with no leading zeros, so address 4096
                            ' with table index 5 gives "0x1000(*5)". Trim removes the blank that
                            ' Str puts in front of the index.
                            Stringa = "0x" & Hex(b.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue) & "(*" & Trim(Str(b.VarAddressAndSize.VarSource.StaticTableIndex)) & ")"
                            If b.CustomTitle <> Stringa Then
                                b.CustomTitle = Stringa
                                'per calcolo esatto della lunghezza della stringa dell'indirizzo
                                b.LarghezzaTesto1 = 0
                                b.LarghezzaTesto2 = 0
                                b.LarghezzaTestoV = 0
                                Me.PlaceControl(False, b, -1, False, True, True, False)
                                ' Only a selected control raises the flag, so a changed title on
                                ' an unselected control does not trigger the layout refresh in
                                ' RefreshControlsByName.
                                If b.Selected Then EseguitoUnSalvataggio = True 'aggiorna orologio in stampa
                            End If


                        Case LandaVik.LorneNex.AddressType.ECTAddressPhysical
                            ' A physical address shows only the hex value, with no suffix.
                            Stringa = "0x" & Hex(b.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue)
                            If b.CustomTitle <> Stringa Then
                                b.CustomTitle = Stringa
                                'per calcolo esatto della lunghezza della stringa dell'indirizzo
                                b.LarghezzaTesto1 = 0
                                b.LarghezzaTesto2 = 0
                                b.LarghezzaTestoV = 0
                                Me.PlaceControl(False, b, -1, False, True, True, False)
                                If b.Selected Then EseguitoUnSalvataggio = True 'aggiorna orologio in stampa
                            End If

                        Case LandaVik.LorneNex.AddressType.ECTAddressSymbolic
                            ' A symbolic address appends the trimmed factory name, for example
                            ' "0x1000(NAME)".
                            Stringa = "0x" & Hex(b.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue) & "(" & Trim(b.VarAddressAndSize.VarSource.FactoryName) & ")"
                            If b.CustomTitle <> Stringa Then
                                b.CustomTitle = Stringa
                                'per calcolo esatto della lunghezza della stringa dell'indirizzo
                                b.LarghezzaTesto1 = 0
                                b.LarghezzaTesto2 = 0
                                b.LarghezzaTestoV = 0
                                Me.PlaceControl(False, b, -1, False, True, True, False)
                                If b.Selected Then EseguitoUnSalvataggio = True 'aggiorna orologio in stampa
                            End If

                    End Select
                End If

        End Select
    End Sub
    ''' <summary>
    ''' An empty MisName matches every control in this window's cache. Otherwise only controls whose
    ''' base measure name equals MisName exactly are refreshed.
    ''' </summary>
    Public Sub RefreshControlsByName(ByVal MisName As String, Optional ByVal LayoutIsOnline As Boolean = False)
        Dim esegutoUnsalvataggio As Boolean

        ' The flag starts False and is shared across every UpdateAddressTitle call in the loop, so
        ' one selected control with a changed title is enough to trigger the refresh.
        esegutoUnsalvataggio = False
        For Each myCtrl As VallaLin.CtrlWinClass In AppState.DisplayState.ControlCache(WindowIndex).Values
            If MisName = "" Or MisName = myCtrl.DbMisBasePuro_get Then
                UpdateAddressTitle(myCtrl, LayoutIsOnline, esegutoUnsalvataggio)
            End If
        Next
        If esegutoUnsalvataggio Then
            ' Alignment groups are cleared before the refresh, which happens only when some
            ' selected control's title changed.
            Me.AlignmentGroups.Clear()
            RefreshSelection(3, False) 'refresh layout
        End If

    End Sub
    ''' <summary>
    ''' Writes the string into one cell. Row and column indexes outside the grid make the
    ''' DataGridView indexers throw.
    ''' </summary>
    Public Sub SetGridCellValue(ByVal LAUTB As System.Windows.Forms.DataGridView, ByVal riga As Integer, ByVal colonna As Integer, ByVal dato As String)
        LAUTB.Rows(riga).Cells(colonna).Value = dato
    End Sub
End Class
End Namespace
