' Keeps window controls in step with the channel database of their device and with the window's
' shared settings. RenumberControlOrder gives each updatable control of a window its own write
' order. ApplyControlDatabaseValues finds a control's channel row and copies titles, limits,
' format, scaling and defaults into its Dtb fields and, unless told not to, into its Custom
' fields. The Set...IfChanged helpers assign through ByRef and return whether anything changed,
' and callers OR these results into autorizzariscrizionedefaultfile. LoadColorSettings fills four
' shared DisplayState fields that ApplyTitleColors and ApplyValueColors then compare against, so
' it runs at the start of each of them.
Imports System.IO
Imports TalvaLor
Imports ECTBaseClassLibrary.LorneNex
Imports VallaLin
Imports LandaVik
Imports GallaNor
Imports AppState
Imports App.Devices

Namespace ControlConfiguration
Partial Module CalibrationWindowLoader

    ''' <summary>
    ''' Gives every updatable control of window NumScheda a distinct
    ''' OrdineScritturaPerLogStoreEChart, then compacts the orders to 1..count when they run past
    ''' the control count. Example: three controls with orders 3, 3, 7 give Maxpriorita 3 and
    ''' Minpriorita 7. The first control moves to 8, so the orders become 8, 3, 7, and compaction
    ''' turns them into 3, 1, 2.
    ''' </summary>
    Sub RenumberControlOrder(ByVal NumScheda As Integer)
        ' Maxpriorita ends as the number of updatable controls, and Minpriorita as the highest
        ' order seen, which later duplicates increment from.
        Dim Maxpriorita As Integer = 0
        Dim Minpriorita As Integer = 0

        If DisplayState.ControlCache.ContainsKey(NumScheda) Then
            For Each c_temp As CtrlWinClass In DisplayState.ControlCache.Item(NumScheda).Values
                If c_temp.CtrlAggiornabile Then
                    ' A control with no order yet starts from its own ID, so orders are filled in
                    ' before duplicates are looked for.
                    If c_temp.OrdineScritturaPerLogStoreEChart = 0 Then c_temp.OrdineScritturaPerLogStoreEChart = c_temp.ID
                    If Minpriorita < c_temp.OrdineScritturaPerLogStoreEChart Then Minpriorita = c_temp.OrdineScritturaPerLogStoreEChart
                    Maxpriorita += 1
                End If
            Next
        End If

        If DisplayState.ControlCache.ContainsKey(NumScheda) Then
            For Each c_temp_1 As CtrlWinClass In DisplayState.ControlCache.Item(NumScheda).Values
                If c_temp_1.CtrlAggiornabile Then
                    For Each c_temp_2 As CtrlWinClass In DisplayState.ControlCache.Item(NumScheda).Values
                        If c_temp_2.CtrlAggiornabile Then
                            If c_temp_1.ID <> c_temp_2.ID Then
                                ' Only the outer control of a clashing pair is moved, to one above
                                ' the highest order so far, so the new value cannot clash with any
                                ' existing one.
                                If c_temp_1.OrdineScritturaPerLogStoreEChart = c_temp_2.OrdineScritturaPerLogStoreEChart Then
                                    Minpriorita += 1
                                    c_temp_1.OrdineScritturaPerLogStoreEChart = Minpriorita
                                    ' After one reassignment the scan moves on to the next outer
                                    ' control, without comparing its new value again.
                                    GoTo fine
                                End If
                            End If
                        End If
                    Next
                End If
fine:
            Next
        End If

        ' Compaction runs only when the highest order exceeds the control count. Orders that
        ' already fit inside 1..count are left as they are, even if they have gaps.
        If Minpriorita > Maxpriorita Then
            Dim priorita As List(Of Integer) = New List(Of Integer)
            Dim elemento As Integer

            priorita.Clear()
            If DisplayState.ControlCache.ContainsKey(NumScheda) Then
                For Each c_temp As CtrlWinClass In DisplayState.ControlCache.Item(NumScheda).Values
                    If c_temp.CtrlAggiornabile Then priorita.Add(c_temp.OrdineScritturaPerLogStoreEChart)
                Next
            End If
            ' Sorting the collected orders makes the index plus one the new compact rank of each
            ' value.
            priorita.Sort()
            For elemento = 0 To priorita.Count - 1
                If DisplayState.ControlCache.ContainsKey(NumScheda) Then
                    For Each c_temp As CtrlWinClass In DisplayState.ControlCache.Item(NumScheda).Values
                        If c_temp.CtrlAggiornabile Then
                            If c_temp.OrdineScritturaPerLogStoreEChart = priorita(elemento) Then
                                c_temp.OrdineScritturaPerLogStoreEChart = (elemento + 1)
                                ' Only the first control holding this value takes the new rank.
                                Exit For
                            End If
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills c from the channel table of the database named by c.DbMisCompleto_get. If
    ''' impostaperterzoscopoNOstrutturadefault is True, only the Dtb fields and the colours are set
    ''' and the Custom fields are left alone. autorizzariscrizionedefaultfile is only ever OR-ed, so
    ''' a True coming in stays True.
    ''' </summary>
    Sub ApplyControlDatabaseValues(ByRef c As CtrlWinClass, ByVal impostaperterzoscopoNOstrutturadefault As Boolean, ByRef autorizzariscrizionedefaultfile As Boolean)
        Dim PathDbUno As String = ""

        ' Text controls have no channel behind them and are left untouched.
        Select Case c.tipo
            Case CtrlTypeEnum.CTRL_TIPO_TESTO
                Exit Sub
        End Select

        If Trim(c.DbMisCompleto_get) = "" Then Exit Sub

        PathDbUno = c.DbMisCompleto_get
        ' The existence check uses the path with the multi-device suffix removed, but
        ' SetCurrentDtb still gets the full path, suffix included.
        If IO.File.Exists(ECTDeviceFunctions.CleanMultiDeviceSuffix(PathDbUno)) Then

            'SCARICO IL DB DI RIFERIMENTO
            If DisplayState.FormStates(c.windowindex).SetCurrentDtb(MdiController.ActiveChildForm, MdiController.RemoteDeviceManager, PathDbUno, MdiController.DeviceXmlStore) = True Then

                ' The ElfOriented flag of the first server node's variable decides the lookup key:
                ' FactoryName when True, the table address TabAdr when False.
                Dim ELF_oriented_control As Boolean = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get).ElfOriented
                With DisplayState.FormStates(c.windowindex).Redraw_control_from_variable_DbDeviceDiverso
                    ' Gauges do not take the title and value colours. For every other type both
                    ' colour pairs are refreshed before the channel lookup.
                    If c.tipo <> CtrlTypeEnum.CTRL_TIPO_GAUGE Then
                        autorizzariscrizionedefaultfile = autorizzariscrizionedefaultfile Or ApplyTitleColors(.Dataset, c)
                        autorizzariscrizionedefaultfile = autorizzariscrizionedefaultfile Or ApplyValueColors(.Dataset, c)
                    End If

                    Dim data_table_name As String = ""
                    Select Case c.tipo
                        ' Only these four types read the Channels table. Every other type ends
                        ' after the colours.
                        Case CtrlTypeEnum.CTRL_TIPO_MIS, CtrlTypeEnum.CTRL_TIPO_LED, CtrlTypeEnum.CTRL_TIPO_GAUGE, CtrlTypeEnum.CTRL_TIPO_POT
                            data_table_name = "Channels"
                            With .Dataset.Tables(data_table_name)
                                Dim foundDataRowViewArray() As DataRowView = Nothing
                                Dim channel_view As DataView = DisplayState.FormStates(c.windowindex).CurrentChannelBaseView(ELF_oriented_control)
                                If ELF_oriented_control = True Then
                                    Dim filter_as_string As String
                                    Select Case c.tipo
                                        Case CtrlTypeEnum.CTRL_TIPO_POT
                                            ' Single quotes are doubled so that a FactoryName
                                            ' containing an apostrophe still gives a valid
                                            ' RowFilter expression. Potentiometers match rows with
                                            ' an odd Type, and the other types match rows with an
                                            ' even one.
                                            filter_as_string = "FactoryName = '" & Replace(c.VarAddressAndSize.VarSource.FactoryName, "'", "''") & "' AND (Type % 2 = 1)"
                                        Case Else
                                            filter_as_string = "FactoryName = '" & Replace(c.VarAddressAndSize.VarSource.FactoryName, "'", "''") & "' AND ((Type % 2 = 0))"
                                    End Select
                                    If .Columns.Contains("Validated") Then filter_as_string &= " AND (Validated=true)"   'OCCHIO AL true che DB ESTERNI NON CI HANNO
                                    If .Columns.Contains("Open") Then
                                        ' For an encrypted database, only rows marked Open are
                                        ' visible to the lookup.
                                        If DisplayState.FormStates(c.windowindex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted Then filter_as_string &= " AND (Open = True)"
                                    End If
                                    channel_view.RowFilter = filter_as_string
                                    ' FindRows searches on the view's Sort column, so the sort
                                    ' must be set to the same key that is passed to FindRows.
                                    channel_view.Sort = "FactoryName"
                                    foundDataRowViewArray = channel_view.FindRows(c.VarAddressAndSize.VarSource.FactoryName)
                                    RiduciRigheInBaseACase2(foundDataRowViewArray, "FactoryName", c.VarAddressAndSize.VarSource.FactoryName, ELF_oriented_control)
                                Else
                                    ' Str gives a leading space for non-negative numbers, for
                                    ' example " 5". In the filter this still reads as TabAdr = 5.
                                    Dim filter_as_string As String = "TabAdr =" & Str(c.VarAddressAndSize.VarSource.StaticTableIndex)
                                    If .Columns.Contains("Open") Then
                                        If DisplayState.FormStates(c.windowindex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted Then filter_as_string &= " AND (Open = True)"
                                    End If
                                    channel_view.RowFilter = filter_as_string
                                    channel_view.Sort = "TabAdr"
                                    foundDataRowViewArray = channel_view.FindRows(Str(c.VarAddressAndSize.VarSource.StaticTableIndex))
                                End If

                                ' Nothing is copied unless exactly one row matches. With no row or
                                ' several rows, every field of c keeps its previous value.
                                If foundDataRowViewArray.Length = 1 Then
                                    ' The column names are built as VarNameL0/VarNameL1 and
                                    ' DescL0/DescL1, so the two Dtb arrays hold one entry per
                                    ' language column.
                                    SetStringIfChanged(c.DtbTitle(0), CStr(foundDataRowViewArray(0)("VarNameL" & Trim(Str(0)))))
                                    SetStringIfChanged(c.DtbTitle(1), CStr(foundDataRowViewArray(0)("VarNameL" & Trim(Str(1)))))
                                    SetStringIfChanged(c.DtbDescription(0), CStr(foundDataRowViewArray(0)("DescL" & Trim(Str(0)))))
                                    SetStringIfChanged(c.DtbDescription(1), CStr(foundDataRowViewArray(0)("DescL" & Trim(Str(1)))))
                                    SetIntIfChanged(c.DtbChannelIndex, CInt(foundDataRowViewArray(0)("TabAdr")))
                                    ' MinGraph and MaxGraph are optional columns and may be null.
                                    ' In either case the previous Dtb limit is kept.
                                    If .Columns.Contains("MinGraph") Then If Not IsDBNull(foundDataRowViewArray(0)("MinGraph")) Then SetDoubleIfChanged(c.DtbLimMinimum_ING_scaled, CDbl(foundDataRowViewArray(0)("MinGraph")))
                                    If .Columns.Contains("MaxGraph") Then If Not IsDBNull(foundDataRowViewArray(0)("MaxGraph")) Then SetDoubleIfChanged(c.DtbLimMaximum_ING_scaled, CDbl(foundDataRowViewArray(0)("MaxGraph")))
                                    SetStringIfChanged(c.DtbFormat, CStr(foundDataRowViewArray(0)("Format")))
                                    SetStringIfChanged(c.DtbAuxiliaryText, CStr(foundDataRowViewArray(0)("Unit")))

                                    ' The converter starts from fixed parameters that
                                    ' GetScalingParameters then overwrites from the
                                    ' CalibrationScalings row linked by Channel_ScalingID. The
                                    ' clone keeps DtbScaling apart from this temporary.
                                    Dim tempConverterScale As New ScaleConverter(0.0, 0.0, 0.0, 0.0, 1.0, 0.0, 1, 0, 0, 0, 0)
                                    GetScalingParameters(foundDataRowViewArray(0), DisplayState.FormStates(c.windowindex).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("CalibrationScalings"), "Channel_ScalingID", tempConverterScale)
                                    c.DtbScaling = tempConverterScale.Clone()

                                    SetULongIfChanged(c.DtbDatoDefaultInBinario_positivo, CULng(foundDataRowViewArray(0)("Default")))
                                    ' A missing WriteDefaultValueIfDisabled column counts as False
                                    ' and is stored as 0. True is stored as 1.
                                    SetShortIfChanged(c.DtbPotSpedDefaultSeDisab, BoolToInt01(BoolFieldIfExists(foundDataRowViewArray(0), "WriteDefaultValueIfDisabled", False)))
                                    ' The raw Type is stored first and then normalised below: 1
                                    ' becomes 0, and any type that IsSigned accepts becomes 256.
                                    c.DtbRepresentationAndControlType = CInt(foundDataRowViewArray(0)("Type"))

                                    If c.DtbRepresentationAndControlType = 1 Then c.DtbRepresentationAndControlType = 0 'Correzione errore 3043

                                    If IsSigned(c.DtbRepresentationAndControlType) Then c.DtbRepresentationAndControlType = 256

                                    ' CorrectionType is copied whatever
                                    ' impostaperterzoscopoNOstrutturadefault is set to.
                                    c.CorrectionTypeDaDDBReadOnly = CInt(foundDataRowViewArray(0)("CorrectionType"))

                                    If impostaperterzoscopoNOstrutturadefault = False Then
                                        ' Only DB_File sources have their StaticTableIndex
                                        ' realigned to the channel index read from the row.
                                        If c.VarAddressAndSize.VarSource.Type = LandaVik.LorneNex.AddressType.DB_File Then _
                                            autorizzariscrizionedefaultfile = autorizzariscrizionedefaultfile Or SetIntIfChanged(c.VarAddressAndSize.VarSource.StaticTableIndex, c.DtbChannelIndex)

                                        ' LEDs keep their own CustomFormat. Every other type takes
                                        ' the database format.
                                        If c.tipo <> CtrlTypeEnum.CTRL_TIPO_LED Then autorizzariscrizionedefaultfile = autorizzariscrizionedefaultfile Or SetStringIfChanged(c.CustomFormat, c.DtbFormat)
                                        ' Scalings are compared with IsEqual and copied as a
                                        ' clone, so CustomScaling never shares an instance with
                                        ' DtbScaling.
                                        If c.CustomScaling.IsEqual(c.DtbScaling) = False Then
                                            autorizzariscrizionedefaultfile = True
                                            c.CustomScaling = c.DtbScaling.Clone()
                                        End If

                                        Select Case c.tipo
                                            ' For MIS and GAUGE a limit change asks for a rewrite.
                                            ' Other types copy the limits without affecting
                                            ' autorizzariscrizionedefaultfile.
                                            Case CtrlTypeEnum.CTRL_TIPO_MIS, CtrlTypeEnum.CTRL_TIPO_GAUGE
                                                autorizzariscrizionedefaultfile = autorizzariscrizionedefaultfile Or SetDoubleIfChanged(c.Custom_TEXTCONTROL_LimMaximum_ING_scaled, c.DtbLimMaximum_ING_scaled)
                                                autorizzariscrizionedefaultfile = autorizzariscrizionedefaultfile Or SetDoubleIfChanged(c.Custom_TEXTCONTROL_LimMinimum_ING_scaled, c.DtbLimMinimum_ING_scaled)
                                            Case Else
                                                c.Custom_TEXTCONTROL_LimMaximum_ING_scaled = c.DtbLimMaximum_ING_scaled
                                                c.Custom_TEXTCONTROL_LimMinimum_ING_scaled = c.DtbLimMinimum_ING_scaled
                                        End Select

                                        autorizzariscrizionedefaultfile = autorizzariscrizionedefaultfile Or SetIntIfChanged(c.RepresentationAndControlType, c.DtbRepresentationAndControlType)

                                        ' DisplayState.LanguageIndex picks which of the two
                                        ' language entries filled above becomes the custom title
                                        ' and description.
                                        autorizzariscrizionedefaultfile = autorizzariscrizionedefaultfile Or SetStringIfChanged(c.CustomTitle, c.DtbTitle(DisplayState.LanguageIndex))
                                        autorizzariscrizionedefaultfile = autorizzariscrizionedefaultfile Or SetStringIfChanged(c.CustomDescription, c.DtbDescription(DisplayState.LanguageIndex))
                                        autorizzariscrizionedefaultfile = autorizzariscrizionedefaultfile Or SetByteIfChanged(c.UMisEn, 1)

                                        'metto dentro ai controlli di grafica anche il valore default se disponibile
                                        If c.tipo = CtrlTypeEnum.CTRL_TIPO_POT Then
                                            ' The byte width comes from the communication object,
                                            ' so the raw limits below match the variable's size on
                                            ' the device.
                                            Dim numeroDiByteInUso As Integer = MdiController.ServerNodes(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(c, MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(c.DbMisBasePuro_get()).ElfOriented)
                                            ' The conversion uses CustomScaling and
                                            ' RepresentationAndControlType, which are both set a
                                            ' few lines above. Moving these lines earlier would
                                            ' convert the limits with stale values.
                                            autorizzariscrizionedefaultfile = autorizzariscrizionedefaultfile Or SetULongIfChanged(c.PotLimMinCustom_NOT_scaled, c.CustomScaling.Ingtobin_X(c.DtbLimMinimum_ING_scaled, numeroDiByteInUso, IsSigned(c.RepresentationAndControlType), False))
                                            autorizzariscrizionedefaultfile = autorizzariscrizionedefaultfile Or SetULongIfChanged(c.PotLimMaxCustom_NOT_scaled, c.CustomScaling.Ingtobin_X(c.DtbLimMaximum_ING_scaled, numeroDiByteInUso, IsSigned(c.RepresentationAndControlType), False))
                                            autorizzariscrizionedefaultfile = autorizzariscrizionedefaultfile Or SetShortIfChanged(c.CustomPotSpedDefaultSeDisab, c.DtbPotSpedDefaultSeDisab)
                                            autorizzariscrizionedefaultfile = autorizzariscrizionedefaultfile Or SetULongIfChanged(c.CustomDatoDefaultInBinario_positivo, c.DtbDatoDefaultInBinario_positivo)
                                        End If

                                        ' The Unit column reaches CustomAuxiliaryText only for the
                                        ' listed measured types. FIXED_TEXT and LED keep their own
                                        ' text.
                                        Select Case c.tipo
                                            Case CtrlTypeEnum.CTRL_TIPO_MEM
                                                autorizzariscrizionedefaultfile = autorizzariscrizionedefaultfile Or SetStringIfChanged(c.CustomAuxiliaryText, c.DtbAuxiliaryText)
                                            Case CtrlTypeEnum.CTRL_TIPO_MIS
                                                autorizzariscrizionedefaultfile = autorizzariscrizionedefaultfile Or SetStringIfChanged(c.CustomAuxiliaryText, c.DtbAuxiliaryText)
                                            Case CtrlTypeEnum.CTRL_TIPO_POT
                                                autorizzariscrizionedefaultfile = autorizzariscrizionedefaultfile Or SetStringIfChanged(c.CustomAuxiliaryText, c.DtbAuxiliaryText)
                                            Case CtrlTypeEnum.CTRL_TIPO_GAUGE
                                                autorizzariscrizionedefaultfile = autorizzariscrizionedefaultfile Or SetStringIfChanged(c.CustomAuxiliaryText, c.DtbAuxiliaryText)
                                            Case CtrlTypeEnum.FIXED_TEXT

                                            Case CtrlTypeEnum.CTRL_TIPO_LED

                                        End Select
                                    End If
                                Else
                                    'RIGA NON TROVATA...IL CONTROLLO RIMANE NELLO STATO RED
                                End If
                            End With
                        Case Else

                    End Select
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Assigns baseunit to campodastudiare when the two differ and returns True. When they are
    ''' equal it returns False, the default value of the function.
    ''' </summary>
    Function SetStringIfChanged(ByRef campodastudiare As String, ByVal baseunit As String) As Boolean
        If baseunit Is Nothing Then baseunit = "" 'encription

        If Not campodastudiare.Equals(baseunit) Then
            campodastudiare = baseunit
            SetStringIfChanged = True
        End If
    End Function

    ''' <summary>
    ''' Differences of up to 0.0001 count as no change. For example, 1.00005 against 1.0 leaves the
    ''' field as it is.
    ''' </summary>
    Function SetDoubleIfChanged(ByRef campodastudiare As Double, ByVal baseunit As Double) As Boolean
        If Math.Abs(campodastudiare - baseunit) > 0.0001 Then
            campodastudiare = baseunit
            ' A value at or beyond the Single range is still stored, but False is returned, so
            ' such a value never asks for a rewrite on its own.
            If campodastudiare > 0 Then
                If campodastudiare >= Single.MaxValue Then
                    Return False
                End If
            ElseIf campodastudiare < 0 Then
                If campodastudiare <= (Single.MaxValue * -1) Then
                    Return False
                End If
            End If
            SetDoubleIfChanged = True
        End If
    End Function

    ''' <summary>
    ''' Same assign-and-report pattern for Integer. The Else branch returns False explicitly.
    ''' </summary>
    Function SetIntIfChanged(ByRef campodastudiare As Integer, ByVal baseunit As Integer) As Boolean
        If campodastudiare <> baseunit Then
            campodastudiare = baseunit
            SetIntIfChanged = True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same assign-and-report pattern for ULong, used for the raw binary limits and default values.
    ''' </summary>
    Function SetULongIfChanged(ByRef campodastudiare As ULong, ByVal baseunit As ULong) As Boolean
        If campodastudiare <> baseunit Then
            campodastudiare = baseunit
            SetULongIfChanged = True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same assign-and-report pattern for Int16, used for the 0/1 flags.
    ''' </summary>
    Function SetShortIfChanged(ByRef campodastudiare As Int16, ByVal baseunit As Int16) As Boolean
        If campodastudiare <> baseunit Then
            campodastudiare = baseunit
            SetShortIfChanged = True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same assign-and-report pattern for Byte.
    ''' </summary>
    Function SetByteIfChanged(ByRef campodastudiare As Byte, ByVal baseunit As Byte) As Boolean
        If campodastudiare <> baseunit Then
            campodastudiare = baseunit
            SetByteIfChanged = True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reloads the shared colours from the dataset, then aligns the title fore colour with
    ''' DisplayState.MaxRows and the back colour with DisplayState.MaxColumns. Returns True if
    ''' either one changed.
    ''' </summary>
    Function ApplyTitleColors(ByVal b As DataSet, ByRef c As CtrlWinClass) As Boolean
        Dim RetVal As Boolean = False

        LoadColorSettings(b)

        'TITLE
        If c.CustomTitleForeColor <> DisplayState.MaxRows Then
            c.CustomTitleForeColor = DisplayState.MaxRows
            RetVal = True
        End If
        If c.CustomTitleBackColor <> DisplayState.MaxColumns Then
            c.CustomTitleBackColor = DisplayState.MaxColumns
            RetVal = True
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Like ApplyTitleColors, but sets the value fore colour from DisplayState.RowSpacing and the
    ''' back colour from DisplayState.ColumnSpacing.
    ''' </summary>
    Function ApplyValueColors(ByVal b As DataSet, ByRef c As CtrlWinClass) As Boolean
        Dim RetVal As Boolean = False

        LoadColorSettings(b)

        'VALUE
        If c.CustomValueForecolor <> DisplayState.RowSpacing Then
            c.CustomValueForecolor = DisplayState.RowSpacing
            RetVal = True
        End If
        If c.CustomValueBackcolor <> DisplayState.ColumnSpacing Then
            c.CustomValueBackcolor = DisplayState.ColumnSpacing
            RetVal = True
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Reads the four colours from row 0 of TabCan, so that table must have at least one row. Each
    ''' missing column falls back to a DisplayState field instead: DefaultMeasureForeColor, OffsetY,
    ''' TimerInterval or RetryCount.
    ''' </summary>
    Sub LoadColorSettings(ByVal b As DataSet)
        With b

            If (.Tables("TabCan").Columns.Contains("ColoreTestoMisure")) Then
                DisplayState.MaxRows = CType(.Tables("TabCan").Rows(0)("ColoreTestoMisure"), Integer)
            Else
                DisplayState.MaxRows = DisplayState.DefaultMeasureForeColor
            End If
            If (.Tables("TabCan").Columns.Contains("ColoreSfondoMisure")) Then
                DisplayState.MaxColumns = CType(.Tables("TabCan").Rows(0)("ColoreSfondoMisure"), Integer)
            Else
                DisplayState.MaxColumns = DisplayState.OffsetY
            End If

            If (.Tables("TabCan").Columns.Contains("ColoreTestoValori")) Then
                DisplayState.RowSpacing = CType(.Tables("TabCan").Rows(0)("ColoreTestoValori"), Integer)
            Else
                DisplayState.RowSpacing = DisplayState.TimerInterval
            End If
            If (.Tables("TabCan").Columns.Contains("ColoreSfondoValori")) Then
                DisplayState.ColumnSpacing = CType(.Tables("TabCan").Rows(0)("ColoreSfondoValori"), Integer)
            Else
                DisplayState.ColumnSpacing = DisplayState.RetryCount
            End If

        End With
    End Sub

    ''' <summary>
    ''' Returns one more than the highest control ID in window NumScheda. For example, IDs 2, 5 and
    ''' 9 give 10. An unknown or empty window gives 1.
    ''' </summary>
    Function NextControlId(ByVal NumScheda As Integer) As Integer
        Dim prioritadisponibile As Integer = 0

        If DisplayState.ControlCache.ContainsKey(NumScheda) Then
            For Each c_temp As CtrlWinClass In DisplayState.ControlCache.Item(NumScheda).Values
                If c_temp.ID > prioritadisponibile Then prioritadisponibile = c_temp.ID
            Next
        End If
        Return (prioritadisponibile + 1)
    End Function

    ''' <summary>
    ''' Adds each of the five graph columns that is missing from the threshold table and records its
    ''' name in TabSogliaColonneAggiunte. Returns True if at least one was added. Columns that
    ''' already exist are skipped, so repeated calls add nothing twice.
    ''' </summary>
    Function EnsureGraphFields(ByVal DtbFinestreSogliaLet As LorneDor.EFITBaseNET, ByRef TabSogliaColonneAggiunte As List(Of String)) As Boolean
        Dim added As Boolean = False

        If Not DtbFinestreSogliaLet.ELVENODtbTableFieldExists("ControlGraphColor", 0) Then 'L'AGGIUNTA E FATTA SIA SUL FILE SIA SUL DB
            DtbFinestreSogliaLet.ELVENODtbTableAddField("ControlGraphColor", 4, 0)
            TabSogliaColonneAggiunte.Add("ControlGraphColor")
            added = True
        End If
        If Not DtbFinestreSogliaLet.ELVENODtbTableFieldExists("LowerBound", 0) Then 'L'AGGIUNTA E FATTA SIA SUL FILE SIA SUL DB
            DtbFinestreSogliaLet.ELVENODtbTableAddField("LowerBound", 1, 0)
            TabSogliaColonneAggiunte.Add("LowerBound")
            added = True
        End If
        If Not DtbFinestreSogliaLet.ELVENODtbTableFieldExists("UpperBound", 0) Then 'L'AGGIUNTA E FATTA SIA SUL FILE SIA SUL DB
            DtbFinestreSogliaLet.ELVENODtbTableAddField("UpperBound", 1, 0)
            TabSogliaColonneAggiunte.Add("UpperBound")
            added = True
        End If
        If Not DtbFinestreSogliaLet.ELVENODtbTableFieldExists("BitSequence", 0) Then 'L'AGGIUNTA E FATTA SIA SUL FILE SIA SUL DB
            DtbFinestreSogliaLet.ELVENODtbTableAddField("BitSequence", 10, 255)
            TabSogliaColonneAggiunte.Add("BitSequence")
            added = True
        End If
        If Not DtbFinestreSogliaLet.ELVENODtbTableFieldExists("BitIndex", 0) Then 'L'AGGIUNTA E FATTA SIA SUL FILE SIA SUL DB
            DtbFinestreSogliaLet.ELVENODtbTableAddField("BitIndex", 10, 255)
            TabSogliaColonneAggiunte.Add("BitIndex")
            added = True
        End If
        Return added
    End Function

    ''' <summary>
    ''' Applies a fixed RGB back colour only when it differs, avoiding needless repaints. While the
    ''' active tab has windows, the background image is removed.
    ''' </summary>
    Sub UpdateBackground(ByVal img As System.Drawing.Image)
        If ActiveContainer IsNot Nothing Then
            If ActiveContainer.BackColor <> Drawing.Color.FromArgb(141, 171, 229) Then ActiveContainer.BackColor = Drawing.Color.FromArgb(141, 171, 229)
            If CountWindowsInActiveTab() > 0 Then
                If ActiveContainer.BackgroundImage IsNot Nothing Then ActiveContainer.BackgroundImage = Nothing
            ElseIf DisplayState.RefreshCounter = 1 Then
                If ActiveContainer.BackgroundImage IsNot Nothing Then ActiveContainer.BackgroundImage = Nothing
                If CalibrationOptions.ActiveTabTracker.GetActivePageKey() <> "" Then
                    Dim um As MelriZa.UserControlTabContainer = FindTabByPageKey(CalibrationOptions.ActiveTabTracker.GetActivePageKey())
                    If Not um Is Nothing Then
                        um.AttivaDocumentiTabbati()
                    End If
                End If
            Else
                ' Otherwise the image img is shown, but only if no image is set yet.
                If ActiveContainer.BackgroundImage Is Nothing Then ActiveContainer.BackgroundImage = img
            End If
        End If
    End Sub

    ''' <summary>
    ''' Calls RefreshControls(False, False) on each display form whose state is marked Loaded. Forms
    ''' that are not loaded are skipped.
    ''' </summary>
    Sub RefreshLoadedWindows()
        Dim i As Integer
        For i = 0 To CType(UBound(DisplayState.FormStates), Short)
            If DisplayState.FormStates(i).Loaded Then
                DisplayState.DisplayForms(i).RefreshControls(False, False)
            End If
        Next
    End Sub

    ''' <summary>
    ''' When a pending operation is active, all loaded windows are refreshed first. At Level 1 the
    ''' window at PendingWindowIndex is also reloaded. The level and both flags are then cleared and
    ''' the status message hidden, whether or not anything was active.
    ''' </summary>
    Sub ResetPendingState()
        If IsActive Then
            RefreshLoadedWindows()
            If Level = 1 Then
                DisplayState.DisplayForms(PendingWindowIndex).ReloadWindow(0, 0, True)
            End If
        End If
        Level = 0
        IsActive = False
        IsBusy = False
        MdiController.HideStatusMessage()
    End Sub

    ''' <summary>
    ''' Collects, for every updatable non-text control in a loaded window, its trimmed upper-case
    ''' DbMisCompleto_get as key and DbMisBasePuro_get as value, keeping each key once. Returns True
    ''' when two different keys share the same value, and leaves those keys in MatchingKeys.
    ''' </summary>
    Function FindDuplicateKeys() As Boolean
        MatchingKeys.Clear()
        Dim flagTwoDevices As Boolean = False

        Dim listdevices As Dictionary(Of String, String) = New Dictionary(Of String, String)
        For Each dictionarywincontrollist As Dictionary(Of Integer, CtrlWinClass) In DisplayState.ControlCache.Values
            For Each c As CtrlWinClass In dictionarywincontrollist.Values
                If DisplayState.FormStates(c.windowindex).Loaded Then
                    If c.CtrlAggiornabile Then
                        If c.tipo = CtrlTypeEnum.CTRL_TIPO_TESTO Then
                            'skip
                        Else
                            With c
                                Dim DbMisCompleto As String = Trim(UCase(.DbMisCompleto_get))
                                If DbMisCompleto <> "" Then
                                    If Not listdevices.ContainsKey(DbMisCompleto) Then listdevices.Add(DbMisCompleto, .DbMisBasePuro_get)
                                End If
                            End With
                        End If
                    End If
                End If
            Next

        Next
        For Each keyvaluepair As KeyValuePair(Of String, String) In listdevices
            Dim var As String = keyvaluepair.Value
            Dim num As Integer = 0
            Dim listofdevices As List(Of String) = New List(Of String)
            ' The inner scan also meets the outer entry itself, so a count of 2 means a second,
            ' different key with the same value. MatchingKeys then holds both keys, and the search
            ' stops at the first such pair.
            For Each keyvaluepair2 As KeyValuePair(Of String, String) In listdevices
                If keyvaluepair2.Value = var Then
                    num += 1
                    listofdevices.Add(keyvaluepair2.Key)
                    If num = 2 Then
                        MatchingKeys = listofdevices
                        flagTwoDevices = True
                        GoTo jump1
                    End If
                End If
            Next
        Next
jump1:
        Return flagTwoDevices
    End Function

End Module
End Namespace
