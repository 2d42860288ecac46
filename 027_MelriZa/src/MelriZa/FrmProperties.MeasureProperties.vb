' Fills the rows of a property form's grids from the display window that
' DisplayControl.DisplayWindowManager.CurrentWindow points to, and makes those rows visible. Most
' settings sit in a pair of rows: a database value, then a custom value. Each pair is passed to
' ValueDifference or ComboDifference once both cells are filled. ColorGrid, CommandGrid and
' SliderGrid are each filled only when they are not Nothing. After that, the grids are resized to
' their contents, and two visibility routines run last.
Namespace MelriZa
Partial Class FrmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    ''' <summary>
    ''' Reads CurrentWindow afresh for every cell, so CurrentWindow must be set before the call.
    ''' Every grid must already hold the rows that are addressed by fixed index. The indices are
    ''' positions in the grids, not the order in which rows are filled. For example, General rows 9
    ''' and 10 are filled before rows 7 and 8.
    ''' </summary>
    Public Sub Proprieta_CTRL_TIPO_MIS()
        ' Keeps only the file name, without folder or extension. For example, a path ending in
        ' "\plant\mis01.db" shows as "mis01".
        GeneralGrid.Rows.Item(0).Cells.Item(_valueColumnIndex).Value = IO.Path.GetFileNameWithoutExtension(DisplayControl.DisplayWindowManager.CurrentWindow.DbMisBase_get)
        GeneralGrid.Rows.Item(0).Visible = True
        ' Stays empty when the device is ElfOriented, so in that case row 1 shows the bare factory
        ' name with no bracketed suffix.
        Dim stemp = ""
        ' The device is looked up only on the first server node, ServerNodes(0), keyed by
        ' DbMisBasePuro_get. The Then branch is empty, so the suffix is built only in the Else
        ' case.
        If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayControl.DisplayWindowManager.CurrentWindow.DbMisBasePuro_get).ElfOriented Then
        Else
            ' Str puts a leading space before a non-negative number, and Trim removes it. For
            ' example, index 5 becomes " 5", then "5", giving " [5]".
            stemp = " [" + Trim(Str(DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.StaticTableIndex)) + "]"
        End If
        ' The Value shows the name with the index suffix. The Tag on the next line keeps the bare
        ' FactoryName, so code that reads the Tag never has to strip " [n]".
        GeneralGrid.Rows.Item(1).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName + stemp
        GeneralGrid.Rows.Item(1).Cells.Item(_valueColumnIndex).Tag = DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName
        GeneralGrid.Rows.Item(1).Visible = True
        GeneralGrid.Rows.Item(2).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.AlignToDB
        GeneralGrid.Rows.Item(2).Visible = True
        ' The database description is picked by AppState.DisplayState.LanguageIndex, while the
        ' custom description in row 10 has no language index.
        GeneralGrid.Rows.Item(9).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.DtbDescription(AppState.DisplayState.LanguageIndex)
        GeneralGrid.Rows.Item(9).Visible = True
        GeneralGrid.Rows.Item(10).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.CustomDescription
        ' Called only after both row 10 (custom) and row 9 (database) hold their values. Moving
        ' this call above either assignment would hand it a cell that has not been filled yet.
        ValueDifference(GeneralGrid, 10, 9)
        GeneralGrid.Rows.Item(10).Visible = True

        ' The title pair uses rows 7 and 8, the same database-then-custom pattern as the
        ' description pair in rows 9 and 10.
        GeneralGrid.Rows.Item(7).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.DtbTitle(AppState.DisplayState.LanguageIndex)
        GeneralGrid.Rows.Item(7).Visible = True
        GeneralGrid.Rows.Item(8).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitle
        ValueDifference(GeneralGrid, 8, 7)
        GeneralGrid.Rows.Item(8).Visible = True

        ' BitSequence is shown as is, with no number formatting, unlike the scaling values below
        ' it.
        ScalingGrid.Rows.Item(0).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.BitSequence
        ScalingGrid.Rows.Item(0).Visible = True
        ' All eight scaling values go through the same formatter with the same arguments, 10 and
        ' ".". This means a database string and its custom counterpart are produced alike before
        ' being handed to ValueDifference.
        ScalingGrid.Rows.Item(1).Cells.Item(_valueColumnIndex).Value = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(DisplayControl.DisplayWindowManager.CurrentWindow.DtbScaling.G1, 10, ".")
        ScalingGrid.Rows.Item(1).Visible = True

        ScalingGrid.Rows.Item(2).Cells.Item(_valueColumnIndex).Value = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(DisplayControl.DisplayWindowManager.CurrentWindow.CustomScaling.G1, 10, ".")
        ValueDifference(ScalingGrid, 2, 1)
        ScalingGrid.Rows.Item(2).Visible = True

        ' The scaling pairs are filled in the order G1, G2, O1, O2, but they sit in the grid as G1
        ' in rows 1–2, O1 in rows 3–4, G2 in rows 5–6 and O2 in rows 7–8.
        ScalingGrid.Rows.Item(5).Cells.Item(_valueColumnIndex).Value = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(DisplayControl.DisplayWindowManager.CurrentWindow.DtbScaling.G2, 10, ".")
        ScalingGrid.Rows.Item(5).Visible = True
        ScalingGrid.Rows.Item(6).Cells.Item(_valueColumnIndex).Value = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(DisplayControl.DisplayWindowManager.CurrentWindow.CustomScaling.G2, 10, ".")
        ValueDifference(ScalingGrid, 6, 5)
        ScalingGrid.Rows.Item(6).Visible = True

        ScalingGrid.Rows.Item(3).Cells.Item(_valueColumnIndex).Value = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(DisplayControl.DisplayWindowManager.CurrentWindow.DtbScaling.O1, 10, ".")
        ScalingGrid.Rows.Item(3).Visible = True
        ScalingGrid.Rows.Item(4).Cells.Item(_valueColumnIndex).Value = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(DisplayControl.DisplayWindowManager.CurrentWindow.CustomScaling.O1, 10, ".")
        ValueDifference(ScalingGrid, 4, 3)
        ScalingGrid.Rows.Item(4).Visible = True

        ScalingGrid.Rows.Item(7).Cells.Item(_valueColumnIndex).Value = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(DisplayControl.DisplayWindowManager.CurrentWindow.DtbScaling.O2, 10, ".")
        ScalingGrid.Rows.Item(7).Visible = True
        ScalingGrid.Rows.Item(8).Cells.Item(_valueColumnIndex).Value = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(DisplayControl.DisplayWindowManager.CurrentWindow.CustomScaling.O2, 10, ".")
        ValueDifference(ScalingGrid, 8, 7)
        ScalingGrid.Rows.Item(8).Visible = True


        ' Integer division by 256 keeps only the high byte as the combo item index, and the low
        ' byte is ignored. For example, 515 (0x0203) gives 515 \ 256 = 2, so the text of item 2 is
        ' stored. An index past the end of Items throws, and there is no Try around it.
        ScalingGrid.Rows.Item(9).Cells.Item(_valueColumnIndex).Value = CType(ScalingGrid.Rows.Item(9).Cells.Item(_valueColumnIndex), DataGridViewComboBoxCell).Items.Item(DisplayControl.DisplayWindowManager.CurrentWindow.DtbRepresentationAndControlType \ 256).ToString
        ScalingGrid.Rows.Item(9).Visible = True
        ScalingGrid.Rows.Item(10).Cells.Item(_valueColumnIndex).Value = CType(ScalingGrid.Rows.Item(10).Cells.Item(_valueColumnIndex), DataGridViewComboBoxCell).Items.Item(DisplayControl.DisplayWindowManager.CurrentWindow.RepresentationAndControlType \ 256).ToString
        ' The representation pair is passed to ComboDifference, not ValueDifference, because both
        ' cells hold combo item text.
        ComboDifference(ScalingGrid, 10, 9)
        ScalingGrid.Rows.Item(10).Visible = True

        ScalingGrid.Rows.Item(11).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.DtbFormat
        ScalingGrid.Rows.Item(11).Visible = True
        ScalingGrid.Rows.Item(12).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.CustomFormat
        ValueDifference(ScalingGrid, 12, 11)
        ScalingGrid.Rows.Item(12).Visible = True

        ScalingGrid.Rows.Item(13).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.DtbAuxiliaryText
        ScalingGrid.Rows.Item(13).Visible = True
        ScalingGrid.Rows.Item(14).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.CustomAuxiliaryText
        ValueDifference(ScalingGrid, 14, 13)
        ScalingGrid.Rows.Item(14).Visible = True

        ' The cell gets a Boolean that is True only when UMisEn equals exactly 1. Any other value,
        ' such as 0 or 2, gives False.
        ScalingGrid.Rows.Item(15).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.UMisEn = 1
        ScalingGrid.Rows.Item(15).Visible = True

        ' When ColorGrid is Nothing, this whole block is skipped, and the resize block below is
        ' also skipped because it checks the same condition.
        If ColorGrid IsNot Nothing Then
            ' CONFIGURAZIONE
            ColorGrid.Rows.Item(0).Cells.Item(_valueColumnIndex).Value = GallaNor.FontModule.StringaFonte(AppState.DisplayState.DisplayFont)
            ColorGrid.Rows.Item(0).Visible = False

            ' The even rows 2, 4, 6 and 8 get only a BackColor, converted from the
            ' AppState.DisplayState integers. Their Value is not touched. Rows 10 and 12 are shown
            ' without any value being set here.
            ColorGrid.Rows.Item(2).Cells.Item(_valueColumnIndex).Style.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(AppState.DisplayState.RowSpacing)
            ColorGrid.Rows.Item(2).Visible = True

            ColorGrid.Rows.Item(4).Cells.Item(_valueColumnIndex).Style.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(AppState.DisplayState.ColumnSpacing)
            ColorGrid.Rows.Item(4).Visible = True

            ColorGrid.Rows.Item(6).Cells.Item(_valueColumnIndex).Style.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(AppState.DisplayState.MaxRows)
            ColorGrid.Rows.Item(6).Visible = True

            ColorGrid.Rows.Item(8).Cells.Item(_valueColumnIndex).Style.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(AppState.DisplayState.MaxColumns)
            ColorGrid.Rows.Item(8).Visible = True
            ColorGrid.Rows.Item(10).Visible = True
            ColorGrid.Rows.Item(12).Visible = True
            ' The Value holds the font rendered as text, and the Tag holds the ControlFont itself,
            ' so both forms stay on the cell.
            ColorGrid.Rows.Item(1).Cells.Item(_valueColumnIndex).Value = GallaNor.FontModule.StringaFonte(DisplayControl.DisplayWindowManager.CurrentWindow.ControlFont)
            ColorGrid.Rows.Item(1).Cells.Item(_valueColumnIndex).Tag = DisplayControl.DisplayWindowManager.CurrentWindow.ControlFont
            ColorGrid.Rows.Item(1).Visible = True
            ' The odd rows 3, 5, 7 and 9 show the current window's custom colors as cell
            ' BackColor, next to the global color rows above them.
            ColorGrid.Rows.Item(3).Cells.Item(_valueColumnIndex).Style.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(DisplayControl.DisplayWindowManager.CurrentWindow.CustomValueForecolor)
            ColorGrid.Rows.Item(3).Visible = True
            ColorGrid.Rows.Item(5).Cells.Item(_valueColumnIndex).Style.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(DisplayControl.DisplayWindowManager.CurrentWindow.CustomValueBackcolor)
            ColorGrid.Rows.Item(5).Visible = True
            ColorGrid.Rows.Item(7).Cells.Item(_valueColumnIndex).Style.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitleForeColor)
            ColorGrid.Rows.Item(7).Visible = True
            ColorGrid.Rows.Item(9).Cells.Item(_valueColumnIndex).Style.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitleBackColor)
            ColorGrid.Rows.Item(9).Visible = True
            ' ReadOnly is cleared before the combo value is assigned. Unlike the scaling combos,
            ' CustomTitlePosition is used directly as the item index, with no division.
            ColorGrid.Rows.Item(11).Cells.Item(_valueColumnIndex).ReadOnly = False
            ColorGrid.Rows.Item(11).Cells.Item(_valueColumnIndex).Value = CType(ColorGrid.Rows.Item(11).Cells.Item(_valueColumnIndex), DataGridViewComboBoxCell).Items.Item(DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitlePosition).ToString
            ColorGrid.Rows.Item(11).Visible = True
            ColorGrid.Rows.Item(13).Cells.Item(_valueColumnIndex).ReadOnly = False
            ColorGrid.Rows.Item(13).Cells.Item(_valueColumnIndex).Value = CType(ColorGrid.Rows.Item(13).Cells.Item(_valueColumnIndex), DataGridViewComboBoxCell).Items.Item(DisplayControl.DisplayWindowManager.CurrentWindow.CustomAuxiliaryTextPosition).ToString
            ColorGrid.Rows.Item(13).Visible = True
        End If

        ' When CommandGrid is Nothing, UpdateRowVisibility and
        ' VisibilityParametriScalaturaInFunzioneDellaBitSequence, which are inside this block, are
        ' not called either.
        If CommandGrid IsNot Nothing Then
            ' COMANDO
            CommandGrid.Rows.Item(0).Cells.Item(_valueColumnIndex).ReadOnly = False
            ' If the assignment throws, the message goes to SuperDebugPrint and filling goes on.
            ' The cell then keeps whatever value it held before.
            Try
                CommandGrid.Rows.Item(0).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.CommandEnabled
            Catch ex As Exception
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            CommandGrid.Rows.Item(0).Visible = True
            CommandGrid.Rows.Item(1).Cells.Item(_valueColumnIndex).ReadOnly = False
            Try
                CommandGrid.Rows.Item(1).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.CommandValue_ON
            Catch ex As Exception
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            CommandGrid.Rows.Item(2).Cells.Item(_valueColumnIndex).ReadOnly = False
            Try
                CommandGrid.Rows.Item(2).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.CommandValue_OFF
            Catch ex As Exception
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            ' CommandImage_Type and CommandShortCutIndex are used directly as combo item indices.
            ' There is no Try here, so an out-of-range index stops the rest of the method.
            CommandGrid.Rows.Item(3).Cells.Item(_valueColumnIndex).Value = CType(CommandGrid.Rows.Item(3).Cells.Item(_valueColumnIndex), DataGridViewComboBoxCell).Items.Item(DisplayControl.DisplayWindowManager.CurrentWindow.CommandImage_Type).ToString
            CommandGrid.Rows.Item(3).Visible = True
            CommandGrid.Rows.Item(4).Cells.Item(_valueColumnIndex).Value = CType(CommandGrid.Rows.Item(4).Cells.Item(_valueColumnIndex), DataGridViewComboBoxCell).Items.Item(DisplayControl.DisplayWindowManager.CurrentWindow.CommandShortCutIndex).ToString
            CommandGrid.Rows.Item(4).Visible = True
            ' CommandSize is stored as its string form, not as the raw value.
            CommandGrid.Rows.Item(5).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.CommandSize.ToString
            CommandGrid.Rows.Item(5).Visible = True
            ' Row 6 stores CommandHue only in the Tag. Its Value is not set in this method.
            CommandGrid.Rows.Item(6).Cells.Item(_valueColumnIndex).Tag = DisplayControl.DisplayWindowManager.CurrentWindow.CommandHue
            CommandGrid.Rows.Item(6).Visible = True
            UpdateRowVisibility()
            VisibilityParametriScalaturaInFunzioneDellaBitSequence()
        End If
        ' Row 0 is always made visible. Rows 1 to 4 take their Visible flag straight from
        ' CustomSliderManagement, so they are hidden whenever it is False.
        If SliderGrid IsNot Nothing Then
            ' GESTIONE PERSONALIZZATA SLIDER
            SliderGrid.Rows.Item(0).Cells.Item(_valueColumnIndex).ReadOnly = False
            Try
                SliderGrid.Rows.Item(0).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.CustomSliderManagement
            Catch ex As Exception
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            SliderGrid.Rows.Item(0).Visible = True
            SliderGrid.Rows.Item(1).Cells.Item(_valueColumnIndex).ReadOnly = False
            Try
                SliderGrid.Rows.Item(1).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.SliderEnabled
            Catch ex As Exception
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            SliderGrid.Rows.Item(1).Visible = DisplayControl.DisplayWindowManager.CurrentWindow.CustomSliderManagement
            SliderGrid.Rows.Item(2).Cells.Item(_valueColumnIndex).ReadOnly = False
            Try
                SliderGrid.Rows.Item(2).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.SliderNonAutomaticDisabling
            Catch ex As Exception
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            SliderGrid.Rows.Item(2).Visible = DisplayControl.DisplayWindowManager.CurrentWindow.CustomSliderManagement
            ' SliderMaximumPercentageChange is stored as a string, and unlike its neighbors, this
            ' assignment has neither a ReadOnly change nor a Try.
            SliderGrid.Rows.Item(3).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.SliderMaximumPercentageChange.ToString
            SliderGrid.Rows.Item(3).Visible = DisplayControl.DisplayWindowManager.CurrentWindow.CustomSliderManagement
            SliderGrid.Rows.Item(4).Cells.Item(_valueColumnIndex).ReadOnly = False
            Try
                SliderGrid.Rows.Item(4).Cells.Item(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.SliderChangeInstantlyApplied
            Catch ex As Exception
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            SliderGrid.Rows.Item(4).Visible = DisplayControl.DisplayWindowManager.CurrentWindow.CustomSliderManagement
        End If

        ' Resizing runs after every value is written, so the widths fit the final cell contents.
        ' Only GeneralGrid, ScalingGrid and, when present, ColorGrid are resized here.
        GeneralGrid.AutoResizeRowHeadersWidth(System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        GeneralGrid.AutoResizeColumns(System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells)

        ScalingGrid.AutoResizeRowHeadersWidth(System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        ScalingGrid.AutoResizeColumns(System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells)

        If Not ColorGrid Is Nothing Then
            ColorGrid.AutoResizeRowHeadersWidth(System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
            ColorGrid.AutoResizeColumns(System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells)
        End If

        ' These two routines run last, after every grid is filled, so none of the Visible
        ' assignments above can overwrite what they set.
        RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()
        RegolaVisibilityCampiCustomSliderInBaseAAbilitazioneGestionePersonalizzata()
    End Sub
#Region " Designer"


#Region " Dichiarazione variabili "

#End Region

#End Region
End Class
End Namespace
