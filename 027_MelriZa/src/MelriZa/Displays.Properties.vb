' Fills the properties form's grids from CurrentWindow, with one routine per control kind. The
' gauge routine fills the general, scaling and gauge grids, and the three-state routine fills only
' the general and scaling grids. Values are mostly written in pairs: a database value goes in one
' row and the matching custom value in the next. ValueDifference or ComboDifference is then called
' with the custom row first and the database row second. Both routines end by autosizing the grids
' they touched and calling RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB, so the grid rows
' and their combo cells must already exist before either routine runs.
Imports DevComponents.DotNetBar
Imports LandaVik
Imports VallaLin
Imports ECTCommLibrary.DbClass
Imports GallaNor
Imports DisplayControl
Imports AppState
Imports ControlConfiguration
Imports App.Devices

Namespace MelriZa
Partial Public Class FrmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    ''' <summary>
    ''' Writes the gauge control's properties into the grid rows by fixed index. Rows that are not
    ''' assigned here, such as general rows 3 to 6, keep whatever value and visibility they already
    ''' had.
    ''' </summary>
    Public Sub Proprieta_CTRL_TIPO_GAUGE()

        Dim fontDiciamo_Gauche As Font
        fontDiciamo_Gauche = New Font(Control.DefaultFont.Name, GetCustomFontSize(DisplayState.ScaleFactor), Drawing.FontStyle.Bold)
        fontDiciamo_Gauche.Dispose()

        ' Shows only the base file name. A path ending in abc.db, for example, is shown as abc.
        GeneralGrid.Rows(0).Cells(_valueColumnIndex).Value = IO.Path.GetFileNameWithoutExtension(CurrentWindow.DbMisBase_get())
        GeneralGrid.Rows(0).Visible = True

        Dim stringone As String = ""
        ' The suffix is added only when the device variable is not ElfOriented. Str of a positive
        ' number puts a leading space before it, so for a StaticTableIndex of 12 Str gives " 12",
        ' Trim makes it "12", and the suffix becomes " [12]".
        If Not ServerNodes(0).ECTCommObj.DevIDVAR(CurrentWindow.DbMisBasePuro_get()).ElfOriented Then stringone = " [" & Trim(Str(CurrentWindow.VarAddressAndSize.VarSource.StaticTableIndex)) & "]"

        GeneralGrid.Rows(1).Cells(_valueColumnIndex).Value = CurrentWindow.VarAddressAndSize.VarSource.FactoryName & stringone
        ' The Tag keeps the bare factory name, without the bracketed index that the displayed
        ' value may carry.
        GeneralGrid.Rows(1).Cells(_valueColumnIndex).Tag = CurrentWindow.VarAddressAndSize.VarSource.FactoryName
        GeneralGrid.Rows(1).Visible = True

        GeneralGrid.Rows(2).Cells(_valueColumnIndex).Value = CurrentWindow.AlignToDB
        GeneralGrid.Rows(2).Visible = True

        GeneralGrid.Rows(9).Cells(_valueColumnIndex).Value() = CurrentWindow.DtbDescription(AppState.DisplayState.LanguageIndex)
        GeneralGrid.Rows(9).Visible = True

        GeneralGrid.Rows(10).Cells(_valueColumnIndex).Value() = CurrentWindow.CustomDescription
        GeneralGrid.Rows(10).Visible = True

        GeneralGrid.Rows(7).Cells(_valueColumnIndex).Value() = CurrentWindow.DtbTitle(AppState.DisplayState.LanguageIndex)
        GeneralGrid.Rows(7).Visible = True

        GeneralGrid.Rows(8).Cells(_valueColumnIndex).Value() = CurrentWindow.CustomTitle
        ' Row 8 holds the custom title and row 7 the database title; this call runs after both
        ' cells have their values.
        ValueDifference(GeneralGrid, 8, 7)

        ' The custom title row is shown only when CustomFormat is not exactly "T". Any other
        ' format, including an empty one, leaves the row visible.
        GeneralGrid.Rows(8).Visible = CurrentWindow.CustomFormat <> "T"

        ScalingGrid.Rows(0).Cells(_valueColumnIndex).Value = CurrentWindow.BitSequence
        ScalingGrid.Rows(0).Visible = True

        ' The scaling rows come in database/custom pairs: 1/2 for G1, 3/4 for O1, 5/6 for G2 and
        ' 7/8 for O2. The numbers are turned into text by the same helper, with arguments 10 and
        ' ".".
        ScalingGrid.Rows(1).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.DtbScaling.G1, 10, ".")
        ScalingGrid.Rows(1).Visible = True

        ScalingGrid.Rows(2).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.CustomScaling.G1, 10, ".")
        ValueDifference(ScalingGrid, 2, 1)
        ScalingGrid.Rows(2).Visible = True

        ScalingGrid.Rows(5).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.DtbScaling.G2, 10, ".")
        ScalingGrid.Rows(5).Visible = True

        ScalingGrid.Rows(6).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.CustomScaling.G2, 10, ".")
        ValueDifference(ScalingGrid, 6, 5)
        ScalingGrid.Rows(6).Visible = True

        ScalingGrid.Rows(3).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.DtbScaling.O1, 10, ".")
        ScalingGrid.Rows(3).Visible = True

        ScalingGrid.Rows(4).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.CustomScaling.O1, 10, ".")
        ValueDifference(ScalingGrid, 4, 3)
        ScalingGrid.Rows(4).Visible = True

        ScalingGrid.Rows(7).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.DtbScaling.O2, 10, ".")
        ScalingGrid.Rows(7).Visible = True

        ScalingGrid.Rows(8).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.CustomScaling.O2, 10, ".")
        ValueDifference(ScalingGrid, 8, 7)
        ScalingGrid.Rows(8).Visible = True

        ' The integer division keeps the high byte. For example, 512 \ 256 = 2 selects item 2,
        ' and 640 or 767 also give 2. The resulting index must exist in the combo's Items,
        ' otherwise Items() throws.
        ScalingGrid.Rows(9).Cells(_valueColumnIndex).Value = CType(ScalingGrid.Rows(9).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(CurrentWindow.DtbRepresentationAndControlType \ 256).ToString
        ScalingGrid.Rows(9).Visible = True

        ' Row 10 carries the custom representation and row 9 the database one. ComboDifference is
        ' called only after both combo values have been set.
        ScalingGrid.Rows(10).Cells(_valueColumnIndex).Value = CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(CurrentWindow.RepresentationAndControlType \ 256).ToString
        ComboDifference(ScalingGrid, 10, 9)
        ScalingGrid.Rows(10).Visible = True

        ' Rows 11/12 (format) and 13/14 (auxiliary text) follow the same database-then-custom
        ' layout, and the cells take the raw strings with no conversion.
        ScalingGrid.Rows(11).Cells(_valueColumnIndex).Value = CurrentWindow.DtbFormat
        ScalingGrid.Rows(11).Visible = True

        ScalingGrid.Rows(12).Cells(_valueColumnIndex).Value = CurrentWindow.CustomFormat
        ValueDifference(ScalingGrid, 12, 11)
        ScalingGrid.Rows(12).Visible = True

        ScalingGrid.Rows(13).Cells(_valueColumnIndex).Value = CurrentWindow.DtbAuxiliaryText
        ScalingGrid.Rows(13).Visible = True

        ScalingGrid.Rows(14).Cells(_valueColumnIndex).Value = CurrentWindow.CustomAuxiliaryText
        ValueDifference(ScalingGrid, 14, 13)
        ScalingGrid.Rows(14).Visible = True

        ' Stores a Boolean, not the number. The cell gets True only when UMisEn equals 1, so 0 or
        ' 2 both give False.
        ScalingGrid.Rows(15).Cells(_valueColumnIndex).Value = CurrentWindow.UMisEn = 1
        ScalingGrid.Rows(15).Visible = True

        'PROPRIETA' CTRL_TIPO_GAUGE (DataGridView gauges)
        Dim iinGaugeType As Integer

        ' Maps the gauge type to a combo item index: Circular gives 0 and Linear gives 1. Any
        ' other value falls back to 0, so it is shown as the first item.
        Select Case CurrentWindow.GaugeType
            Case CtrlWinClass.GaugeTypeEnum.Circular : iinGaugeType = 0
            Case CtrlWinClass.GaugeTypeEnum.Linear : iinGaugeType = 1
            Case Else
                iinGaugeType = 0
        End Select

        ' The index chosen above must exist in the combo's Items. A Linear gauge therefore needs
        ' at least two items.
        _gaugeGrid.Rows(0).Cells(_valueColumnIndex).Value = CType(_gaugeGrid.Rows(0).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(iinGaugeType).ToString
        ' The gauge type row is shown only when ExtendedGaugeEnabled is set.
        _gaugeGrid.Rows(0).Visible = ExtendedGaugeEnabled

        Dim iinGaugeOrientation As Integer

        ' Orientation uses the same mapping: Vertical gives 0, Horizontal gives 1, and any other
        ' value falls back to 0.
        Select Case CurrentWindow.GaugeOrientation
            Case CtrlWinClass.GaugeOrientationEnum.Vertical : iinGaugeOrientation = 0
            Case CtrlWinClass.GaugeOrientationEnum.Horizontal : iinGaugeOrientation = 1
            Case Else
                iinGaugeOrientation = 0
        End Select

        _gaugeGrid.Rows(1).Cells(_valueColumnIndex).Value = CType(_gaugeGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(iinGaugeOrientation).ToString
        ' Orientation is shown only for a Linear gauge (index 1) with ExtendedGaugeEnabled set. An
        ' unknown gauge type maps to 0, which also hides this row.
        _gaugeGrid.Rows(1).Visible = iinGaugeType = 1 And ExtendedGaugeEnabled

        _gaugeGrid.Rows(2).Cells(_valueColumnIndex).Value = CurrentWindow.Gauge_AllowUserChange
        _gaugeGrid.Rows(2).Visible = ExtendedGaugeEnabled

        _gaugeGrid.Rows(3).Cells(_valueColumnIndex).Value = CurrentWindow.LedOrGaugeOrCustomControlSize.ToString
        _gaugeGrid.Rows(3).Visible = True

        ' Rows 4 to 6 hold the red, yellow and ok range texts exactly as the getters return them,
        ' and they are always shown.
        _gaugeGrid.Rows(4).Cells(_valueColumnIndex).Value = CurrentWindow.GetRedAlertRangeValuesString
        _gaugeGrid.Rows(4).Visible = True

        _gaugeGrid.Rows(5).Cells(_valueColumnIndex).Value = CurrentWindow.GetYellowAlertRangeValuesString
        _gaugeGrid.Rows(5).Visible = True

        _gaugeGrid.Rows(6).Cells(_valueColumnIndex).Value = CurrentWindow.GetOkRangeValuesString
        _gaugeGrid.Rows(6).Visible = True

        ' The limits use rows 8/10 for the database minimum and maximum and rows 9/11 for the
        ' custom minimum and maximum. No difference call is made for these pairs.
        _gaugeGrid.Rows(8).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.DtbLimMinimum_ING_scaled, 10, ".")
        _gaugeGrid.Rows(8).Visible = True

        _gaugeGrid.Rows(10).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.DtbLimMaximum_ING_scaled, 10, ".")
        _gaugeGrid.Rows(10).Visible = True

        _gaugeGrid.Rows(9).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.Custom_TEXTCONTROL_LimMinimum_ING_scaled, 10, ".")
        _gaugeGrid.Rows(9).Visible = True

        _gaugeGrid.Rows(11).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.Custom_TEXTCONTROL_LimMaximum_ING_scaled, 10, ".")
        _gaugeGrid.Rows(11).Visible = True

        _gaugeGrid.Rows(7).Cells(_valueColumnIndex).Value = CurrentWindow.GaugeRequestedDivider.ToString
        _gaugeGrid.Rows(7).Visible = True

        _gaugeGrid.Rows(12).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.GaugeMajor, 10, ".")
        _gaugeGrid.Rows(12).Visible = True

        ' The delay uses 2 instead of 10 as the helper's second argument, unlike every other
        ' number in these grids.
        _gaugeGrid.Rows(13).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.GaugeDelay, 2, ".")
        _gaugeGrid.Rows(13).Visible = True

        ' Autosizing runs after all the cells are filled, so widths are measured against the
        ' values just written and not against the grid's earlier contents.
        GeneralGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        GeneralGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        ScalingGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        ScalingGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        _gaugeGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        _gaugeGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        ' Runs after every Visible flag above has been set, so any visibility it applies overrides
        ' the values assigned in this routine.
        RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()

    End Sub

    ''' <summary>
    ''' Fills the same general and scaling rows as the gauge routine, by the same indices and rules.
    ''' The gauge grid is neither filled nor autosized here.
    ''' </summary>
    Public Sub Proprieta_CTRL_TIPO_THREESTATE()

        Dim fontDiciamo_Gauche As Font
        fontDiciamo_Gauche = New Font(Control.DefaultFont.Name, GetCustomFontSize(DisplayState.ScaleFactor), Drawing.FontStyle.Bold)
        fontDiciamo_Gauche.Dispose()

        GeneralGrid.Rows(0).Cells(_valueColumnIndex).Value = IO.Path.GetFileNameWithoutExtension(CurrentWindow.DbMisBase_get())
        GeneralGrid.Rows(0).Visible = True

        Dim stringone As String = ""
        ' Adds " [index]" only when the variable is not ElfOriented; a StaticTableIndex of 12
        ' gives " [12]".
        If Not ServerNodes(0).ECTCommObj.DevIDVAR(CurrentWindow.DbMisBasePuro_get()).ElfOriented Then stringone = " [" & Trim(Str(CurrentWindow.VarAddressAndSize.VarSource.StaticTableIndex)) & "]"

        GeneralGrid.Rows(1).Cells(_valueColumnIndex).Value = CurrentWindow.VarAddressAndSize.VarSource.FactoryName & stringone
        ' The Tag keeps the factory name without the bracketed index.
        GeneralGrid.Rows(1).Cells(_valueColumnIndex).Tag = CurrentWindow.VarAddressAndSize.VarSource.FactoryName
        GeneralGrid.Rows(1).Visible = True
        GeneralGrid.Rows(2).Cells(_valueColumnIndex).Value = CurrentWindow.AlignToDB
        GeneralGrid.Rows(2).Visible = True
        GeneralGrid.Rows(9).Cells(_valueColumnIndex).Value() = CurrentWindow.DtbDescription(AppState.DisplayState.LanguageIndex)
        GeneralGrid.Rows(9).Visible = True
        GeneralGrid.Rows(10).Cells(_valueColumnIndex).Value() = CurrentWindow.CustomDescription
        GeneralGrid.Rows(10).Visible = True
        GeneralGrid.Rows(7).Cells(_valueColumnIndex).Value() = CurrentWindow.DtbTitle(AppState.DisplayState.LanguageIndex)
        GeneralGrid.Rows(7).Visible = True

        GeneralGrid.Rows(8).Cells(_valueColumnIndex).Value() = CurrentWindow.CustomTitle
        ValueDifference(GeneralGrid, 8, 7)

        ' As in the gauge routine, the custom title row is hidden only when CustomFormat is
        ' exactly "T".
        GeneralGrid.Rows(8).Visible = CurrentWindow.CustomFormat <> "T"

        ScalingGrid.Rows(0).Cells(_valueColumnIndex).Value = CurrentWindow.BitSequence
        ScalingGrid.Rows(0).Visible = True

        ' The database and custom scaling pairs are the same as before: 1/2 for G1, 3/4 for O1,
        ' 5/6 for G2 and 7/8 for O2.
        ScalingGrid.Rows(1).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.DtbScaling.G1, 10, ".")
        ScalingGrid.Rows(1).Visible = True

        ScalingGrid.Rows(2).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.CustomScaling.G1, 10, ".")
        ValueDifference(ScalingGrid, 2, 1)
        ScalingGrid.Rows(2).Visible = True

        ScalingGrid.Rows(5).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.DtbScaling.G2, 10, ".")
        ScalingGrid.Rows(5).Visible = True

        ScalingGrid.Rows(6).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.CustomScaling.G2, 10, ".")
        ValueDifference(ScalingGrid, 6, 5)
        ScalingGrid.Rows(6).Visible = True

        ScalingGrid.Rows(3).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.DtbScaling.O1, 10, ".")
        ScalingGrid.Rows(3).Visible = True

        ScalingGrid.Rows(4).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.CustomScaling.O1, 10, ".")
        ValueDifference(ScalingGrid, 4, 3)
        ScalingGrid.Rows(4).Visible = True

        ScalingGrid.Rows(7).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.DtbScaling.O2, 10, ".")
        ScalingGrid.Rows(7).Visible = True

        ScalingGrid.Rows(8).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(CurrentWindow.CustomScaling.O2, 10, ".")
        ValueDifference(ScalingGrid, 8, 7)
        ScalingGrid.Rows(8).Visible = True

        ' The index is the high byte, and it must be within the combo's Items.
        ScalingGrid.Rows(9).Cells(_valueColumnIndex).Value = CType(ScalingGrid.Rows(9).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(CurrentWindow.DtbRepresentationAndControlType \ 256).ToString
        ScalingGrid.Rows(9).Visible = True

        ScalingGrid.Rows(10).Cells(_valueColumnIndex).Value = CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(CurrentWindow.RepresentationAndControlType \ 256).ToString
        ' The comparison runs only after the custom row 10 and the database row 9 both have their
        ' combo values.
        ComboDifference(ScalingGrid, 10, 9)
        ScalingGrid.Rows(10).Visible = True

        ScalingGrid.Rows(11).Cells(_valueColumnIndex).Value = CurrentWindow.DtbFormat
        ScalingGrid.Rows(11).Visible = True

        ScalingGrid.Rows(12).Cells(_valueColumnIndex).Value = CurrentWindow.CustomFormat
        ValueDifference(ScalingGrid, 12, 11)
        ScalingGrid.Rows(12).Visible = True

        ScalingGrid.Rows(13).Cells(_valueColumnIndex).Value = CurrentWindow.DtbAuxiliaryText
        ScalingGrid.Rows(13).Visible = True

        ScalingGrid.Rows(14).Cells(_valueColumnIndex).Value = CurrentWindow.CustomAuxiliaryText
        ValueDifference(ScalingGrid, 14, 13)
        ScalingGrid.Rows(14).Visible = True

        ' The cell gets True only when UMisEn equals 1.
        ScalingGrid.Rows(15).Cells(_valueColumnIndex).Value = CurrentWindow.UMisEn = 1
        ScalingGrid.Rows(15).Visible = True

        ' Autosizing waits until every general and scaling cell has its final value.
        GeneralGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        GeneralGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        ScalingGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        ScalingGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        ' Called last, so any visibility it sets wins over the flags assigned above.
        RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()

    End Sub


End Class
End Namespace
