' Fills the form's property grids with the settings of the current display window, for either a
' memory-dump control or a LED control. Each method writes values into fixed row indices of
' GeneralGrid, ColorGrid, ScalingGrid and BitGrid, makes rows visible or hidden, and then
' auto-sizes the grids. Both methods read DisplayWindowManager.CurrentWindow and DisplayState, so
' the current window must be set before either is called. The rows must already exist at those
' indices, and the combo cells must already hold their items, because values are chosen by item
' position. The LED method shows each database value next to its custom counterpart and passes
' each pair to ValueDifference or ComboDifference.
Option Strict Off
Option Explicit On

Imports LandaVik
Imports IxneLor.RemoteDeviceManagementInterface
Imports IxneLor
Imports ECTDbClassLibrary
Imports GallaNor.ModInterface
Imports GallaNor.RemoteDeviceManagementInterface.Structures
Imports LandaVik.Enumerators
Imports LorneDor
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid
Imports GallaNor
Imports DisplayControl
Imports AppState
Imports App.Devices


Namespace MelriZa
Partial Public Class FrmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

#Region " Property "
    ''' <summary>
    ''' Channel decides only whether the address row (row 3) is filled and shown. The file name,
    ''' size, bytes-per-row combo and colour rows are set in every case.
    ''' </summary>
    Public Sub Proprieta_CTRL_TIPO_MEMDUMP(ByVal Channel As Boolean)
        GeneralGrid.Rows(0).Cells(_valueColumnIndex).Value = IO.Path.GetFileNameWithoutExtension(DisplayWindowManager.CurrentWindow.DbMisBase_get)
        GeneralGrid.Rows(0).Visible = True

        ' When Channel is False, row 3 is not touched here, so it keeps whatever value and
        ' visibility it already had.
        If Channel Then
            Dim AddressStr As String = ""
            ' The address text depends on the source type. Momentary gives "*" plus the static
            ' table index, so 12 becomes "*12". Fixed gives "0x" plus the address in hex, so 4096
            ' becomes "0x1000". NominativeFactory gives the factory name. Any other type leaves
            ' the empty string.
            Select Case DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.Type
                Case LorneNex.AddressType.Momentary
                    ' Str puts a leading space before non-negative numbers (Str(12) is " 12"), and
                    ' Trim removes it so the prefix sits right next to the digits.
                    AddressStr = "*" & Trim(Str(DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.StaticTableIndex))
                Case LorneNex.AddressType.Fixed
                    AddressStr = "0x" & Hex(DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue)
                Case LorneNex.AddressType.NominativeFactory
                    AddressStr = DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName
            End Select
            GeneralGrid.Rows(3).Cells(_valueColumnIndex).Value = AddressStr
            GeneralGrid.Rows(3).Visible = True
            GeneralGrid.Rows(3).Tag = "MEMDUMP"
        End If

        ' The size is written as trimmed text, with the same Str/Trim handling as the address.
        GeneralGrid.Rows(5).Cells(_valueColumnIndex).Value = Trim(Str(DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)))
        GeneralGrid.Rows(5).Visible = True

        ' Values 0 to 4 are kept as they are, and anything else, including negatives, becomes 4.
        ' For example, 7 gives 4 and -1 gives 4. The combo in row 6 therefore needs at least five
        ' items.
        Dim EB2Byte As Integer = DisplayWindowManager.CurrentWindow.EsponenteBase2NByteMemDumpRiga
        Select Case EB2Byte
            Case 0 To 4
            Case Else
                EB2Byte = 4
        End Select
        Dim Casella As System.Windows.Forms.DataGridViewComboBoxCell
        ' With Option Strict Off the cell is converted implicitly, so this fails at run time if
        ' row 6's value cell is not a combo cell.
        Casella = GeneralGrid.Rows(6).Cells(_valueColumnIndex)
        GeneralGrid.Rows(6).Cells(_valueColumnIndex).Value = Casella.Items(EB2Byte).ToString
        GeneralGrid.Rows(6).Visible = True

        ' In ColorGrid, even rows show DisplayState values and odd rows show the window's own font
        ' and colours. Here the font row 0 is filled but hidden, and rows 10 and 12 are hidden.
        ColorGrid.Rows(0).Cells(_valueColumnIndex).Value = GallaNor.FontModule.StringaFonte(DisplayState.DisplayFont)
        ColorGrid.Rows(0).Visible = False
        ' Each colour is an integer turned into a .NET Color and shown as the cell's background,
        ' not as text.
        ColorGrid.Rows(2).Cells(_valueColumnIndex).Style.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(DisplayState.RowSpacing)
        ColorGrid.Rows(2).Visible = True
        ColorGrid.Rows(4).Cells(_valueColumnIndex).Style.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(DisplayState.ColumnSpacing)
        ColorGrid.Rows(4).Visible = True
        ColorGrid.Rows(6).Cells(_valueColumnIndex).Style.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(DisplayState.MaxRows)
        ColorGrid.Rows(6).Visible = True
        ColorGrid.Rows(8).Cells(_valueColumnIndex).Style.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(DisplayState.MaxColumns)
        ColorGrid.Rows(8).Visible = True
        ColorGrid.Rows(10).Visible = False
        ColorGrid.Rows(12).Visible = False

        ' The cell's Value holds the font as text from StringaFonte, while its Tag keeps the font
        ' object itself, so code reading the row can get the font without parsing the text.
        ColorGrid.Rows(1).Cells(_valueColumnIndex).Value = GallaNor.FontModule.StringaFonte(DisplayWindowManager.CurrentWindow.ControlFont)
        ColorGrid.Rows(1).Cells(_valueColumnIndex).Tag = DisplayWindowManager.CurrentWindow.ControlFont
        ColorGrid.Rows(1).Visible = True
        ColorGrid.Rows(3).Cells(_valueColumnIndex).Style.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(DisplayWindowManager.CurrentWindow.CustomValueForecolor)
        ColorGrid.Rows(3).Visible = True
        ColorGrid.Rows(5).Cells(_valueColumnIndex).Style.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(DisplayWindowManager.CurrentWindow.CustomValueBackcolor)
        ColorGrid.Rows(5).Visible = True
        ColorGrid.Rows(7).Cells(_valueColumnIndex).Style.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(DisplayWindowManager.CurrentWindow.CustomTitleForeColor)
        ColorGrid.Rows(7).Visible = True
        ColorGrid.Rows(9).Cells(_valueColumnIndex).Style.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(DisplayWindowManager.CurrentWindow.CustomTitleBackColor)
        ColorGrid.Rows(9).Visible = True
        ColorGrid.Rows(11).Visible = False
        ColorGrid.Rows(13).Visible = False

        ' Resizing comes after every value is written, so header and column widths fit the new
        ' text.
        GeneralGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        GeneralGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        ColorGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        ColorGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

    End Sub

    Public Sub Proprieta_CTRL_TIPO_LED()

        Dim MyNewSizedFont As New Font(Control.DefaultFont.Name, GallaNor.FontModule.GetCustomFontSize(DisplayState.ScaleFactor), FontStyle.Bold)

        ' The file name is shown the same way as for the memory dump.
        GeneralGrid.Rows(0).Cells(_valueColumnIndex).Value = IO.Path.GetFileNameWithoutExtension(DisplayWindowManager.CurrentWindow.DbMisBase_get)
        GeneralGrid.Rows(0).Visible = True

        Dim IndexSuffix As String = ""
        ' The static table index is added only when the variable's entry in the first server
        ' node's DevIDVAR is not ElfOriented. For example, factory "Temp" with index 5 shows "Temp
        ' [5]". The Tag keeps the bare name without the suffix.
        If Not MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayWindowManager.CurrentWindow.DbMisBasePuro_get).ElfOriented Then IndexSuffix = " [" & Trim(Str(DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.StaticTableIndex)) & "]"
        GeneralGrid.Rows(1).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName & IndexSuffix
        GeneralGrid.Rows(1).Cells(_valueColumnIndex).Tag = DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName

        GeneralGrid.Rows(1).Visible = True
        ' Row 2 holds AlignToDB, which is written before
        ' RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB runs at the end of this method.
        GeneralGrid.Rows(2).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.AlignToDB
        GeneralGrid.Rows(2).Visible = True

        ' Rows 9 and 10 hold the database description in the current language and the custom
        ' description. Unlike the titles, this pair is not passed to ValueDifference.
        GeneralGrid.Rows(9).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.DtbDescription(DisplayState.LanguageIndex)
        GeneralGrid.Rows(9).Visible = True

        GeneralGrid.Rows(10).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.CustomDescription
        GeneralGrid.Rows(10).Visible = True
        GeneralGrid.Rows(7).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.DtbTitle(DisplayState.LanguageIndex)
        GeneralGrid.Rows(7).Visible = True

        ' Row 8, the custom title, is compared with row 7, the database title. It is then hidden
        ' when CustomFormat is "T", the same format that selects comparison type 2 further down.
        GeneralGrid.Rows(8).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.CustomTitle
        ValueDifference(GeneralGrid, 8, 7)
        GeneralGrid.Rows(8).Visible = Not CBool(DisplayWindowManager.CurrentWindow.CustomFormat = "T")

        '#########################################################################################################################

        ScalingGrid.Rows(0).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.BitSequence
        ScalingGrid.Rows(0).Visible = True

        ' The scaling rows come in pairs, database first and custom second: rows 1 and 2 hold G1,
        ' 3 and 4 hold O1, 5 and 6 hold G2, 7 and 8 hold O2. Every number goes through
        ' NUM_to_STRINGA_decimali_significativi with the same 10 and "." arguments.
        ScalingGrid.Rows(1).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.DtbScaling.G1, 10, ".")
        ScalingGrid.Rows(1).Visible = True
        ScalingGrid.Rows(2).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.CustomScaling.G1, 10, ".")
        ValueDifference(ScalingGrid, 2, 1)
        ScalingGrid.Rows(2).Visible = True

        ScalingGrid.Rows(5).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.DtbScaling.G2, 10, ".")
        ScalingGrid.Rows(5).Visible = True
        ScalingGrid.Rows(6).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.CustomScaling.G2, 10, ".")
        ValueDifference(ScalingGrid, 6, 5)
        ScalingGrid.Rows(6).Visible = True

        ScalingGrid.Rows(3).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.DtbScaling.O1, 10, ".")
        ScalingGrid.Rows(3).Visible = True
        ScalingGrid.Rows(4).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.CustomScaling.O1, 10, ".")
        ValueDifference(ScalingGrid, 4, 3)
        ScalingGrid.Rows(4).Visible = True

        ScalingGrid.Rows(7).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.DtbScaling.O2, 10, ".")
        ScalingGrid.Rows(7).Visible = True
        ScalingGrid.Rows(8).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayWindowManager.CurrentWindow.CustomScaling.O2, 10, ".")
        ValueDifference(ScalingGrid, 8, 7)
        ScalingGrid.Rows(8).Visible = True

        ' The item index is the type divided by 256 and truncated, that is its high byte. For
        ' example, 768 gives 3, 896 gives 3 and 640 gives 2. The result must stay below the
        ' combo's item count.
        ScalingGrid.Rows(9).Cells(_valueColumnIndex).Value = CType(ScalingGrid.Rows(9).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(DisplayWindowManager.CurrentWindow.DtbRepresentationAndControlType \ 256).ToString
        ScalingGrid.Rows(9).Visible = True
        ' The custom type uses the same high-byte indexing as row 9, and ComboDifference then
        ' compares it with row 9.
        ScalingGrid.Rows(10).Cells(_valueColumnIndex).Value = CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(DisplayWindowManager.CurrentWindow.RepresentationAndControlType \ 256).ToString
        ComboDifference(ScalingGrid, 10, 9)
        ScalingGrid.Rows(10).Visible = True
        ' Rows 11 and 12 of ScalingGrid are always hidden for a LED.
        ScalingGrid.Rows(11).Visible = False
        ScalingGrid.Rows(12).Visible = False

        ' Rows 13 and 14 hold the auxiliary text, database first and custom second, and are
        ' compared like the other pairs.
        ScalingGrid.Rows(13).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.DtbAuxiliaryText
        ScalingGrid.Rows(13).Visible = True
        ScalingGrid.Rows(14).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.CustomAuxiliaryText
        ValueDifference(ScalingGrid, 14, 13)
        ScalingGrid.Rows(14).Visible = True

        '#######################################################################################################

        BitGrid.Rows(8).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.LedOrGaugeOrCustomControlSize.ToString
        BitGrid.Rows(8).Visible = True

        Dim XXXX As Integer
        ' The colour ID is mapped to a combo item position: dark lime green 0, light lime green 1,
        ' green 2, red 3, white 4, black 5. Any other ID leaves XXXX at 0, which selects the first
        ' item. The combo in row 0 needs at least six items.
        Select Case DisplayWindowManager.CurrentWindow.LedColorID
            Case TipoColoriSmart3DeltaY.ColoreRosso
                XXXX = 3
            Case TipoColoriSmart3DeltaY.ColoreVerdeLimeDark
                XXXX = 0
            Case TipoColoriSmart3DeltaY.ColoreVerdeLimeLight
                XXXX = 1
            Case TipoColoriSmart3DeltaY.ColoreVerde
                XXXX = 2
            Case TipoColoriSmart3DeltaY.ColoreBianco
                XXXX = 4
            Case TipoColoriSmart3DeltaY.ColoreNero
                XXXX = 5
        End Select

        Dim MyComboBoxCell As DataGridViewComboBoxCell = CType(BitGrid.Rows(0).Cells(_valueColumnIndex), DataGridViewComboBoxCell)


        BitGrid.Rows(0).Cells(_valueColumnIndex).Value = MyComboBoxCell.Items(XXXX).ToString
        BitGrid.Rows(0).Visible = True

        Dim ValoreMinimo As Double = 0
        Dim ValoreMassimo As Double = 0
        Dim Titolo As String = DisplayWindowManager.CurrentWindow.CustomTitle

        ' The comparison type is chosen from CustomFormat: "T" gives 2, "B1" gives 3, "B0" gives
        ' 4, and any other format gives 0 or 1 depending on how the two limits compare. For "B1"
        ' and "B0" the minimum and maximum both stay 0.
        Dim TipoDiConfronto As Byte
        If DisplayWindowManager.CurrentWindow.CustomFormat = "T" Then
            TipoDiConfronto = 2

            ' The limits are sorted so that ValoreMinimo is never greater than ValoreMassimo. For
            ' example, LedLimMinIng 50 and LedLimMaxIng 20 give a minimum of 20 and a maximum of
            ' 50.
            If DisplayWindowManager.CurrentWindow.LedLimMinIng < DisplayWindowManager.CurrentWindow.LedLimMaxIng Then
                ValoreMinimo = DisplayWindowManager.CurrentWindow.LedLimMinIng
                ValoreMassimo = DisplayWindowManager.CurrentWindow.LedLimMaxIng
            Else
                ValoreMinimo = DisplayWindowManager.CurrentWindow.LedLimMaxIng
                ValoreMassimo = DisplayWindowManager.CurrentWindow.LedLimMinIng
            End If
        ElseIf DisplayWindowManager.CurrentWindow.CustomFormat = "B1" Then
            TipoDiConfronto = 3
        ElseIf DisplayWindowManager.CurrentWindow.CustomFormat = "B0" Then
            TipoDiConfronto = 4
        Else
            ' Equal limits fall into this branch, so limits of 30 and 30 give type 0 with both
            ' values at 30. Limits of 20 and 50 take the else branch and give type 1.
            If DisplayWindowManager.CurrentWindow.LedLimMinIng >= DisplayWindowManager.CurrentWindow.LedLimMaxIng Then

                '' Il minimo si deve confrontare con il Massimo
                TipoDiConfronto = 0
                ValoreMinimo = DisplayWindowManager.CurrentWindow.LedLimMaxIng
                ValoreMassimo = DisplayWindowManager.CurrentWindow.LedLimMinIng

            Else
                '' Il Massimo si deve confrontare con il Minimo
                TipoDiConfronto = 1
                ValoreMinimo = DisplayWindowManager.CurrentWindow.LedLimMinIng
                ValoreMassimo = DisplayWindowManager.CurrentWindow.LedLimMaxIng

            End If
        End If

        Dim MyComboBoxCell2 As DataGridViewComboBoxCell = CType(BitGrid.Rows(1).Cells(_valueColumnIndex), DataGridViewComboBoxCell)
        ' The comparison type is used directly as an item position, so the combo in row 1 needs at
        ' least five items.
        BitGrid.Rows(1).Cells(_valueColumnIndex).Value = MyComboBoxCell2.Items(TipoDiConfronto).ToString
        BitGrid.Rows(1).Visible = True

        BitGrid.Rows(2).Cells(_valueColumnIndex).Value = Titolo
        ' Minimum and maximum go in rows 3 and 5, formatted like the scaling values. LowerBound
        ' and UpperBound sit between them in rows 4 and 6, and the bit index goes in row 7.
        BitGrid.Rows(3).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(ValoreMinimo, 10, ".")
        BitGrid.Rows(5).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(ValoreMassimo, 10, ".")
        BitGrid.Rows(4).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.LowerBound
        BitGrid.Rows(6).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.UpperBound
        BitGrid.Rows(7).Cells(_valueColumnIndex).Value = DisplayWindowManager.CurrentWindow.BitIndex
        BitGrid.Rows(2).Visible = True
        BitGrid.Rows(3).Visible = True
        BitGrid.Rows(4).Visible = True
        BitGrid.Rows(5).Visible = True
        BitGrid.Rows(6).Visible = True
        BitGrid.Rows(7).Visible = True
        ' This call runs once all BitGrid rows are filled and visible. It is called again after
        ' the colour section with the same window.
        VerificaAttivazioneCampiLedInBaseAtipoDiconfronto(DisplayWindowManager.CurrentWindow)
        '#######################################################################################################

        GeneralGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        GeneralGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        ScalingGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        ScalingGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        BitGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        BitGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        ''Colori
        If ColorGrid IsNot Nothing Then
            ColorGrid.Rows(0).Cells(_valueColumnIndex).Value = GallaNor.FontModule.StringaFonte(DisplayState.DisplayFont)
            ColorGrid.Rows(0).Visible = False
            ' For a LED, rows 6 and 8 are set to fixed black and white instead of the DisplayState
            ' colours the memory-dump method uses. Rows 2 and 4 are not set here.
            ColorGrid.Rows(6).Cells(_valueColumnIndex).Style.BackColor = Color.Black
            ColorGrid.Rows(6).Visible = True
            ColorGrid.Rows(8).Cells(_valueColumnIndex).Style.BackColor = Color.White
            ColorGrid.Rows(8).Visible = True

            ColorGrid.Rows(1).Cells(_valueColumnIndex).Value = GallaNor.FontModule.StringaFonte(DisplayWindowManager.CurrentWindow.ControlFont)
            ColorGrid.Rows(1).Cells(_valueColumnIndex).Tag = DisplayWindowManager.CurrentWindow.ControlFont
            ColorGrid.Rows(1).Visible = True
            ColorGrid.Rows(7).Cells(_valueColumnIndex).Style.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(DisplayWindowManager.CurrentWindow.CustomTitleForeColor)
            ColorGrid.Rows(7).Visible = True
            ColorGrid.Rows(9).Cells(_valueColumnIndex).Style.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(DisplayWindowManager.CurrentWindow.CustomTitleBackColor)
            ColorGrid.Rows(9).Visible = True

            ' Instead of hiding ColorGrid rows 11 and 13 as the memory-dump method does, this
            ' method sets entries 11 and 13 of DisplayWindowManager.ColumnFlags to True.
            DisplayWindowManager.ColumnFlags(11) = True
            DisplayWindowManager.ColumnFlags(13) = True

            ColorGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
            ColorGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        End If


        VerificaAttivazioneCampiLedInBaseAtipoDiconfronto(DisplayWindowManager.CurrentWindow)

        ' This call runs last, after every row has its value and visibility, so any visibility it
        ' sets overrides what was set above.
        RegolaVisibilityCampiCustomInBaseAPropertyAlignToDB()

    End Sub
#End Region
End Class
End Namespace
