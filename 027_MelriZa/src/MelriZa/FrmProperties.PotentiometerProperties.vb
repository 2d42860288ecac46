' Fills the property grids of the properties form with the values of the current window when it is
' a potentiometer control. Proprieta_CTRL_TIPO_POT reads DisplayWindowManager.CurrentWindow and
' DisplayState and writes each value into the _valueColumnIndex cell of a fixed row in
' GeneralGrid, ScalingGrid, ColorGrid or CalibrationGrid, then sets that row's visibility. Custom
' and database-default values come in row pairs. ValueDifference and ComboDifference compare a
' pair after both cells are filled and paint the custom cell White when it matches and Moccasin
' when it differs. All three comparison helpers do nothing when more than one element is selected
' in the current window's form.
Imports TalvaLor
Imports LandaVik
Imports GallaNor.FontModule
Imports IxneLor
Imports IxneLor.FormAndControlModule
Imports GallaNor.CommonModuleAC
Imports DisplayControl
Imports AppState
Imports App.Devices

Namespace MelriZa
Partial Public Class FrmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

    ''' <summary>
    ''' Rows are addressed only by fixed index, not by the order of the statements below, so the
    ''' designer's row layout of each grid must keep these positions. A comparison call always
    ''' follows the filling of both rows of its pair, because it reads the cell values just written.
    ''' </summary>
    Public Sub Proprieta_CTRL_TIPO_POT()

        ' Riga 0 - Indice database principale
        Me.GeneralGrid.Rows(0).Cells(_valueColumnIndex).Value = System.IO.Path.GetFileNameWithoutExtension(DisplayWindowManager.CurrentWindow.DbMisBase_get())

        Me.GeneralGrid.Rows(0).Visible = True

        ' Riga 1 - nome fattore di conversione
        ' Contiene l'indice della misura converted/raw e [s] se Static
        Dim indicestr As String = ""


        ' Only variables that are not ElfOriented get the static table index appended in brackets.
        ' For example, factory name "K" with index 3 is shown as "K [3]". Str puts a leading space
        ' before a non-negative number, which Trim removes.
        If Not MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayWindowManager.CurrentWindow.DbMisBasePuro_get()).ElfOriented Then
            indicestr = " [" & Trim(Str(DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.StaticTableIndex)) & "]"
        End If
        Me.GeneralGrid.Rows(1).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName & indicestr
        ' The Tag keeps the bare factory name without the bracket suffix, so the plain name stays
        ' available apart from the displayed text.
        Me.GeneralGrid.Rows(1).Cells(_valueColumnIndex).Tag = DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName


        Me.GeneralGrid.Rows(1).Visible = True

        ' Riga 2 - AlignToDB
        Me.GeneralGrid.Rows(2).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.AlignToDB
        Me.GeneralGrid.Rows(2).Visible = True

        ' Riga 9 - Descrizione e scalatura DB
        Me.GeneralGrid.Rows(9).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.DtbDescription(DisplayState.LanguageIndex)
        Me.GeneralGrid.Rows(9).Visible = True

        ' Riga 10 - Descrizione e scalatura e formato custom
        Me.GeneralGrid.Rows(10).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.CustomDescription
        Me.GeneralGrid.Rows(10).Visible = True


        ' Riga 7 - Titolo e scalatura default
        Me.GeneralGrid.Rows(7).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.DtbTitle(DisplayState.LanguageIndex)
        Me.GeneralGrid.Rows(7).Visible = True

        ' Riga 8 - Titolo e scalatura  custom
        Me.GeneralGrid.Rows(8).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.CustomTitle
        Me.GeneralGrid.Rows(8).Visible = True

        ' Riga 0 - Bitsequence
        Me.ScalingGrid.Rows(0).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.BitSequence
        Me.ScalingGrid.Rows(0).Visible = True

        ' Riga 1 - gain
        Me.ScalingGrid.Rows(1).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.DtbScaling.G1, 10, ".")
        Me.ScalingGrid.Rows(1).Visible = True
        ' Riga 2 - gain di default opzione custom
        Me.ScalingGrid.Rows(2).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.CustomScaling.G1, 10, ".")
        ' Colors the custom gain in row 2 against the default in row 1. Rows 6/5, 4/3, 8/7, 12/11
        ' and 14/13 below follow the same custom-then-default argument order.
        ValueDifference(Me.ScalingGrid, 2, 1)
        Me.ScalingGrid.Rows(2).Visible = True

        ' Riga 5 - gain default DB
        Me.ScalingGrid.Rows(5).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.DtbScaling.G2, 10, ".")
        Me.ScalingGrid.Rows(5).Visible = True


        ' Riga 6 - gain di default opzione custom
        Me.ScalingGrid.Rows(6).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.CustomScaling.G2, 10, ".")
        ValueDifference(Me.ScalingGrid, 6, 5)
        Me.ScalingGrid.Rows(6).Visible = True

        ' Riga 3 - offset
        Me.ScalingGrid.Rows(3).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.DtbScaling.O1, 10, ".")
        Me.ScalingGrid.Rows(3).Visible = True


        ' Riga 4 - offset di default opzione custom
        Me.ScalingGrid.Rows(4).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.CustomScaling.O1, 10, ".")
        ValueDifference(Me.ScalingGrid, 4, 3)
        Me.ScalingGrid.Rows(4).Visible = True


        ' Riga 7 - offset default DB
        Me.ScalingGrid.Rows(7).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.DtbScaling.O2, 10, ".")
        Me.ScalingGrid.Rows(7).Visible = True


        ' Riga 8 - offset di default opzione custom
        Me.ScalingGrid.Rows(8).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.CustomScaling.O2, 10, ".")
        ValueDifference(Me.ScalingGrid, 8, 7)
        Me.ScalingGrid.Rows(8).Visible = True

        ' Riga 11 - format
        Me.ScalingGrid.Rows(11).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.DtbFormat
        Me.ScalingGrid.Rows(11).Visible = True
        ' Riga 12 - format default opzione custom
        Me.ScalingGrid.Rows(12).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.CustomFormat
        ValueDifference(Me.ScalingGrid, 12, 11)
        Me.ScalingGrid.Rows(12).Visible = True

        ' Riga 9 - Representation&Control_Type default DB
        Me.ScalingGrid.Rows(9).Cells(_valueColumnIndex).Value = CType(Me.ScalingGrid.Rows(9).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(DisplayWindowManager.CurrentWindow.DtbRepresentationAndControlType \ 256).ToString
        Me.ScalingGrid.Rows(9).Visible = True

        ' Riga 10 - Representation&Control_Type default opzione custom
        Me.ScalingGrid.Rows(10).Cells(_valueColumnIndex).Value = CType(Me.ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(DisplayWindowManager.CurrentWindow.RepresentationAndControlType \ 256).ToString
        ' The comparison is between the item texts set just above. Two codes with the same upper
        ' byte therefore show as equal even if their lower bytes differ.
        ComboDifference(Me.ScalingGrid, 10, 9)
        Me.ScalingGrid.Rows(10).Visible = True

        ' Riga 13 - Auxiliary text default DB
        Me.ScalingGrid.Rows(13).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.DtbAuxiliaryText
        Me.ScalingGrid.Rows(13).Visible = True

        ' Riga 14 - Auxiliary text custom
        Me.ScalingGrid.Rows(14).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.CustomAuxiliaryText
        ValueDifference(Me.ScalingGrid, 14, 13)
        Me.ScalingGrid.Rows(14).Visible = True

        ' Riga 15 Umisen
        Me.ScalingGrid.Rows(15).Cells(_valueColumnIndex).Value = (DisplayWindowManager.CurrentWindow.UMisEn = 1)
        Me.ScalingGrid.Rows(15).Visible = True

        ' Popolo la tab "Layout" (1)

        ' Riga 0: StaticText.Font
        Me.ColorGrid.Rows(0).Cells(_valueColumnIndex).Value = StringaFonte(DisplayState.DisplayFont)
        ' The font text is written into the cell, but the row stays hidden.
        Me.ColorGrid.Rows(0).Visible = False

        ' Riga 2 BagroundColor visualizzazione Falsa
        Me.ColorGrid.Rows(2).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(DisplayState.RowSpacing)
        Me.ColorGrid.Rows(2).Visible = True
        ' Riga 4
        Me.ColorGrid.Rows(4).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(DisplayState.ColumnSpacing)
        Me.ColorGrid.Rows(4).Visible = True

        ' Riga 6
        Me.ColorGrid.Rows(6).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(DisplayState.MaxRows)
        Me.ColorGrid.Rows(6).Visible = True

        ' Riga 8
        Me.ColorGrid.Rows(8).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(DisplayState.MaxColumns)
        Me.ColorGrid.Rows(8).Visible = True

        ' Riga 10
        Me.ColorGrid.Rows(10).Visible = False

        ' Riga 12
        Me.ColorGrid.Rows(12).Visible = False


        ' Popolo la tab "Layout" (2)

        ' Riga 1: Control.Font 
        Me.ColorGrid.Rows(1).Cells(_valueColumnIndex).Value = StringaFonte(DisplayWindowManager.CurrentWindow.ControlFont)
        ' Value holds the readable font description, while Tag keeps the ControlFont object
        ' itself.
        Me.ColorGrid.Rows(1).Cells(_valueColumnIndex).Tag = DisplayWindowManager.CurrentWindow.ControlFont
        Me.ColorGrid.Rows(1).Visible = True

        ' Riga 3 ForeColor
        Me.ColorGrid.Rows(3).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(DisplayWindowManager.CurrentWindow.CustomValueForecolor)
        Me.ColorGrid.Rows(3).Visible = True

        ' Riga 5 BackColor
        Me.ColorGrid.Rows(5).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(DisplayWindowManager.CurrentWindow.CustomValueBackcolor)
        Me.ColorGrid.Rows(5).Visible = True

        ' Riga 7 TitleForeColor
        Me.ColorGrid.Rows(7).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(DisplayWindowManager.CurrentWindow.CustomTitleForeColor)
        Me.ColorGrid.Rows(7).Visible = True

        ' Riga 9 TitleBackColor
        Me.ColorGrid.Rows(9).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(DisplayWindowManager.CurrentWindow.CustomTitleBackColor)
        Me.ColorGrid.Rows(9).Visible = True

        ' Riga 11
        Me.ColorGrid.Rows(11).Visible = False

        ' Riga 13
        Me.ColorGrid.Rows(13).Visible = False

        ' Entries 11 and 13 of the shared DisplayWindowManager.ColumnFlags array are set. The
        ' array lives outside this form, so the change outlasts this method.
        DisplayWindowManager.ColumnFlags(11) = True
        DisplayWindowManager.ColumnFlags(13) = True

        ' Riga 0 di INIZIALIZZAZIONE e behaviuor

        ' Riga PotSliderID
        Me.CalibrationGrid.Rows(0).Cells(_valueColumnIndex).Value = CType(Me.CalibrationGrid.Rows(0).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(DisplayWindowManager.CurrentWindow.PotSliderID - 1).ToString
        Me.CalibrationGrid.Rows(0).Visible = True

        ' Riga DtbPotSpedDefaultSeDisab scatto default se disabiltata
        Me.CalibrationGrid.Rows(8).Cells(_valueColumnIndex).Value = (DisplayWindowManager.CurrentWindow.DtbPotSpedDefaultSeDisab = 1)
        Me.CalibrationGrid.Rows(8).Visible = True

        ' Riga CustomPotSpedDefaultSeDisab
        Me.CalibrationGrid.Rows(9).Cells(_valueColumnIndex).Value = (DisplayWindowManager.CurrentWindow.CustomPotSpedDefaultSeDisab = 1)
        Me.CalibrationGrid.Rows(9).Visible = True

        ' Riga PotSliderOrientation
        Me.CalibrationGrid.Rows(1).Cells(_valueColumnIndex).Value = CType(Me.CalibrationGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(DisplayWindowManager.CurrentWindow.PotSliderOrientation).ToString
        Me.CalibrationGrid.Rows(1).Visible = True

        ' Riga 2,4,3,5,6,7 - gestisce la visibilitaà degli slider in base alla bitseq default
        Visualizza_min_max_default_potenziometro(DisplayWindowManager.CurrentWindow)
        Me.CalibrationGrid.Rows(2).Visible = True
        Me.CalibrationGrid.Rows(4).Visible = True
        Me.CalibrationGrid.Rows(3).Visible = True
        Me.CalibrationGrid.Rows(5).Visible = True
        Me.CalibrationGrid.Rows(6).Visible = True
        Me.CalibrationGrid.Rows(7).Visible = True


        ' Riga StoreToCalibration1Enable
        Me.CalibrationGrid.Rows(11).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.StoreToCalibration1Enable
        ' The tooltip text is looked up through MdiController.GetLocalizedText with the frmProp
        ' section and TOOLTIP_STOREENABLE key.
        Me.CalibrationGrid.Rows(11).Cells(_valueColumnIndex).ToolTipText = MdiController.GetLocalizedText("frmProp", "TOOLTIP_STOREENABLE", Nothing)

        ' The enable flag can be edited only when StoreMapVisibility is true. This reads the
        ' window property, not row 10's cell, so ticking row 10 later does not change ReadOnly
        ' here.
        Me.CalibrationGrid.Rows(11).Cells(_valueColumnIndex).ReadOnly = Not DisplayWindowManager.CurrentWindow.StoreMapVisibility
        Me.CalibrationGrid.Rows(11).Visible = True

        ' Riga StoreMapVisibility
        Me.CalibrationGrid.Rows(10).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.StoreMapVisibility
        Me.CalibrationGrid.Rows(10).Visible = True


        ' Riga StoreDescriptorName
        Me.CalibrationGrid.Rows(12).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.StoreDescriptorName
        Me.CalibrationGrid.Rows(12).Visible = True


        ' Riga CorrectionTypeDaDDBReadonly
        If (DisplayWindowManager.CurrentWindow.CorrectionTypeDaDDBReadOnly < 0) Then
            Me.CalibrationGrid.Rows(13).Cells(_valueColumnIndex).Value = CType(Me.CalibrationGrid.Rows(13).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(0).ToString
        Else
            Me.CalibrationGrid.Rows(13).Cells(_valueColumnIndex).Value = CType(Me.CalibrationGrid.Rows(13).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(DisplayWindowManager.CurrentWindow.CorrectionTypeDaDDBReadOnly).ToString
        End If
        Me.CalibrationGrid.Rows(13).Visible = True

        ' Autoresize of columns
        Me.GeneralGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        Me.GeneralGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        Me.ScalingGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        Me.ScalingGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        Me.ColorGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        Me.ColorGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        Me.CalibrationGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        Me.CalibrationGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        ' Runs last, after all grids are filled, so it works on the values just loaded from
        ' AlignToDB and the custom fields.
        RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()

    End Sub

    ''' <summary>
    ''' Compares the custom cell at row rowc with the default cell at row rowd in the same grid and
    ''' colours only the custom cell. When the custom cell has no value, "equal" means the default
    ''' cell matches cellabiancadef, or, for a combo default row other than 9, matches the combo's
    ''' first item. Otherwise Object.Equals compares the two values, e.g. "2" against "1.5" gives
    ''' Moccasin and "1.5" against "1.5" gives White.
    ''' </summary>
    Public Sub ValueDifference(ByVal Grid As DBDataGridView, ByVal rowc As Short, ByVal rowd As Short)

        ' se siamo in modalità elemento la colonna prorpieta viene occultata

        If DisplayState.DisplayForms(DisplayWindowManager.CurrentWindow.windowindex).CountSelected() > 1 Then Exit Sub

        ' Any exception is caught and only passed to SuperDebugPrint, so a failed comparison
        ' leaves the colour unchanged and the calling fill method continues.
        Try

            ' se lo scalatore è vuoto allora lo scalatore default è bianco
            If Grid.Rows(rowc).Cells(_valueColumnIndex).Value Is Nothing Then
                ' Used as the "no value" reference for a default cell, so an empty custom cell
                ' whose default also matches it counts as equal and stays white.
                Dim cellabiancadef As String = ""
                ' traveso di eccezzioni tra la var equiv del db e se stessa sia in tabella scaling che in tabella bitsequence
                If rowc <> 10 Then
                    ' String.Equals with an object argument returns False when the default cell's
                    ' value is Nothing, so that case is painted Moccasin.
                    If cellabiancadef.Equals(Grid.Rows(rowd).Cells(_valueColumnIndex).Value) Then
                        Grid.Rows(rowc).Cells(_valueColumnIndex).Style.BackColor = Color.White
                    Else ' se no è di un colore diverso quello evidenziato 
                        Grid.Rows(rowc).Cells(_valueColumnIndex).Style.BackColor = Color.Moccasin
                    End If
                Else
                    ' Row 10 with default row 9 is treated like any other pair. Only row 10 paired
                    ' with a different default row takes the combo branch below.
                    If rowd = 9 Then
                        If cellabiancadef.Equals(Grid.Rows(rowd).Cells(_valueColumnIndex).Value) Then
                            Grid.Rows(rowc).Cells(_valueColumnIndex).Style.BackColor = Color.White
                        Else ' se no è di un colore diverso quello evidenziato 
                            Grid.Rows(rowc).Cells(_valueColumnIndex).Style.BackColor = Color.Moccasin
                        End If
                    Else
                        ' The default cell is cast to a combo cell and compared with its own first
                        ' item. A default still on item 0 counts as matching an empty custom cell.
                        If CType(Grid.Rows(rowd).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(0).ToString.Equals(Grid.Rows(rowd).Cells(_valueColumnIndex).Value) Then
                            Grid.Rows(rowc).Cells(_valueColumnIndex).Style.BackColor = Color.White
                        Else ' se no è di un colore diverso quello evidenziato 
                            Grid.Rows(rowc).Cells(_valueColumnIndex).Style.BackColor = Color.Moccasin
                        End If
                    End If
                End If
            Else
                ' se lo scalatore NON è vuoto allora lo scalatore default si colora 
                If Grid.Rows(rowc).Cells(_valueColumnIndex).Value.Equals(Grid.Rows(rowd).Cells(_valueColumnIndex).Value) Then
                    ' se è uguale è bianco 
                    Grid.Rows(rowc).Cells(_valueColumnIndex).Style.BackColor = Color.White
                Else ' se no è di un colore diverso quello evidenziato 
                    Grid.Rows(rowc).Cells(_valueColumnIndex).Style.BackColor = Color.Moccasin
                End If
            End If

        Catch ex As Exception
            ' Reports only the exception message; the cell keeps whatever colour it had before the
            ' call.
            SuperDebugPrint(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Compares the item texts written by the fill method, so equality depends on the displayed
    ''' entry, not on the underlying code. There is no exception handling here, unlike in
    ''' ValueDifference.
    ''' </summary>
    Public Sub ComboDifference(ByVal Grid As DBDataGridView, ByVal rowc As Short, ByVal rowd As Short)

        ' se siamo in modalità elemento la colonna prorpieta viene occultata
        If DisplayState.DisplayForms(DisplayWindowManager.CurrentWindow.windowindex).CountSelected() > 1 Then Exit Sub

        If Grid.Rows(rowc).Cells(_valueColumnIndex).Value.Equals(Grid.Rows(rowd).Cells(_valueColumnIndex).Value) Then
            CType(Grid.Rows(rowc).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Style.BackColor = Color.White
        Else ' se no è di un colore diverso quello evidenziato 
            CType(Grid.Rows(rowc).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Style.BackColor = Color.Moccasin
        End If
    End Sub

    ''' <summary>
    ''' Compares background colours rather than values, matching the colour rows that hold no text.
    ''' The custom cell's BackColor is then overwritten with White or Moccasin, replacing the colour
    ''' it showed before.
    ''' </summary>
    Public Sub ColorDifference(ByVal Grid As DBDataGridView, ByVal rowc As Short, ByVal rowd As Short)

        ' se siamo in modalità elemento la colonna prorpieta viene occultata
        If DisplayState.DisplayForms(DisplayWindowManager.CurrentWindow.windowindex).CountSelected() > 1 Then Exit Sub

        ' System.Drawing.Color.Equals also compares how the colour was created, not just its ARGB
        ' values, so a named colour and an identical ARGB colour are reported as different.
        If Grid.Rows(rowc).Cells(_valueColumnIndex).Style.BackColor.Equals(Grid.Rows(rowd).Cells(_valueColumnIndex).Style.BackColor) Then
            Grid.Rows(rowc).Cells(_valueColumnIndex).Style.BackColor = Color.White
        Else ' se no è di un colore diverso quello evidenziato 
            Grid.Rows(rowc).Cells(_valueColumnIndex).Style.BackColor = Color.Moccasin
        End If
    End Sub


End Class
End Namespace
