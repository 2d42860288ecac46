' Fills the property grids of this form (GeneralGrid, ScalingGrid, ColorGrid, CommandGrid and,
' when it exists, SliderGrid) from the display window that
' DisplayControl.DisplayWindowManager.CurrentWindow currently points at. Each property goes into
' the value column of a fixed row index, and that row is then made visible. Most reads sit in
' their own Try block, so a property that throws is only logged through
' CommonModuleAC.SuperDebugPrint and the remaining rows still load. After the values are in place,
' helper routines run that may override the visibility set here, and every grid is finally resized
' to its contents.
Imports DevComponents.Editors.DateTimeAdv
Imports ECTDbClassLibrary
Imports ECTDbClassLibrary.Display
Imports LandaVik
Imports LandaVik.clsVariabili
Imports LandaVik.TextModule
Imports IxneLor.FormAndControlModule
Imports GallaNor
Imports TorriRix
Imports LorneDor.clsVariabiliStorici
Imports IxneLor
Imports DevComponents.DotNetBar.Metro
Imports System.ComponentModel
Imports MelriZa.DisplaysLibrary
Imports DevComponents.DotNetBar
Imports ValsaLix


Namespace MelriZa
Partial Public Class FrmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

#Region " Procedure Personalizzazioni Finestra "

    ''' <summary>
    ''' Loads the memory-type control properties into the grids. Channel decides whether the address
    ''' row is filled and shown. Every value is read from the current window, so one must be
    ''' selected before the call.
    ''' </summary>
    Public Sub Proprieta_CTRL_TIPO_MEM(ByVal Channel As Boolean)

        ' Receives the text form of the variable address built in the Select Case below. It stays
        ' empty for any address type not handled there.
        Dim StrAddress As String

        Try
            ' Shows the file name without path or extension of the value returned by
            ' DbMisBase_get. If that call throws, the cell keeps its old content, but row 0 is
            ' still made visible on the next line.
            GeneralGrid.Rows(0).Cells(_valueColumnIndex).Value = System.IO.Path.GetFileNameWithoutExtension(DisplayControl.DisplayWindowManager.CurrentWindow.DbMisBase_get())
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        GeneralGrid.Rows(0).Visible = True

        ' When Channel is False, row 3 is neither written nor made visible here, so it keeps
        ' whatever state it already had.
        If Channel = True Then

            ' Indirizzo: a tag, a indirizzo o factory
            StrAddress = ""
            ' Picks the display form from the source type. A tag with StaticTableIndex 12 gives
            ' "*12", because Trim strips the leading sign space that Str adds to positive numbers.
            ' An absolute address of 4096 gives "0x1000". A factory source shows its name as is.
            Select Case DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.Type
                Case LorneNex.AddressType.ADDT_TAG
                    StrAddress = "*" & Trim(Str(DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.StaticTableIndex))
                Case LorneNex.AddressType.ADDT_ADR
                    StrAddress = "0x" & Hex(DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue())
                Case LorneNex.AddressType.ADDT_FACTORY
                    StrAddress = DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName
            End Select
            GeneralGrid.Rows(3).Cells(_valueColumnIndex).Value = StrAddress
            GeneralGrid.Rows(3).Visible = True
            ' The tag labels the row with a fixed string, so it can be told apart without relying
            ' on its index.
            GeneralGrid.Rows(3).Tag = "MEMADDR"
        End If

        ' Dimensione
        Try
            ' Index into the size combo of row 4.
            Dim Current_Index_At_Position_5 As Integer
            ' CustomSize is treated as 1-based, so 1 is subtracted to get a list position. The
            ' clamp on the next two lines keeps the index in 0..7. For example, size 4 selects
            ' item 3, size 0 becomes 0, and size 12 becomes 7. The combo therefore needs at least
            ' eight items.
            Current_Index_At_Position_5 = DisplayControl.DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown) - 1
            If Current_Index_At_Position_5 < 0 Then Current_Index_At_Position_5 = 0
            If Current_Index_At_Position_5 > 7 Then Current_Index_At_Position_5 = 7

            ' A combo cell value must match one of its items, so the item text is looked up rather
            ' than the index being stored.
            GeneralGrid.Rows(4).Cells(_valueColumnIndex).Value = DirectCast(GeneralGrid.Rows(4).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(Current_Index_At_Position_5).ToString()
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        GeneralGrid.Rows(4).Visible = True

        ' Bit Sequence
        ScalingGrid.Rows(0).Cells(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.BitSequence
        ScalingGrid.Rows(0).Visible = True

        ' Minimo
        Try
            ' Minimum, maximum and their offsets go to the even rows 2, 6, 4 and 8, all converted
            ' to text with the same call, using 10 and "." as arguments.
            ScalingGrid.Rows(2).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayControl.DisplayWindowManager.CurrentWindow.CustomScaling.G1, 10, ".")
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ScalingGrid.Rows(2).Visible = True

        ' Massimo
        Try
            ScalingGrid.Rows(6).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayControl.DisplayWindowManager.CurrentWindow.CustomScaling.G2, 10, ".")
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ScalingGrid.Rows(6).Visible = True

        ' Offset Minimo
        Try
            ScalingGrid.Rows(4).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayControl.DisplayWindowManager.CurrentWindow.CustomScaling.O1, 10, ".")
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ScalingGrid.Rows(4).Visible = True

        ' Offset Massimo
        Try
            ScalingGrid.Rows(8).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(DisplayControl.DisplayWindowManager.CurrentWindow.CustomScaling.O2, 10, ".")
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ScalingGrid.Rows(8).Visible = True

        ' Tipo di rappresentazione
        Try
            ' Integer division by 256 keeps only the upper byte of RepresentationAndControlType as
            ' the combo index. For example, 515 (0x0203) \ 256 = 2 selects item 2, and the low
            ' byte 3 is not used here.
            ScalingGrid.Rows(10).Cells(_valueColumnIndex).Value = DirectCast(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(DisplayControl.DisplayWindowManager.CurrentWindow.RepresentationAndControlType \ 256).ToString
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ScalingGrid.Rows(10).Visible = True

        ' Formato
        Try
            ScalingGrid.Rows(12).Cells(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.CustomFormat
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ScalingGrid.Rows(12).Visible = True

        ' Runs after row 12 holds the current format. The constant 11 is passed through unchanged.
        GetConversionTypeAndSetFormatProperties(11)

        ' Auxiliary Text
        Try
            ScalingGrid.Rows(14).Cells(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.CustomAuxiliaryText
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ScalingGrid.Rows(14).Visible = True

        ' Multi risoluzione
        Try
            ' The multi-resolution check box is True only when UMisEn equals 1. Any other value
            ' shows it unchecked.
            ScalingGrid.Rows(15).Cells(_valueColumnIndex).Value = (DisplayControl.DisplayWindowManager.CurrentWindow.UMisEn = 1)
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ScalingGrid.Rows(15).Visible = True

        ' Font
        Try
            ColorGrid.Rows(0).Cells(_valueColumnIndex).Value = StringaFonte(AppState.DisplayState.DisplayFont)
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ColorGrid.Rows(0).Visible = False

        ' ForeColor
        Try
            ' Colour rows show the colour as the cell background instead of as text.
            ' GetNETColorFromInt turns the stored integer into a .NET Color. Rows 2 to 8 read
            ' their integers from AppState.DisplayState fields, while the odd rows 3 to 9 read
            ' from the current window.
            ColorGrid.Rows(2).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(AppState.DisplayState.RowSpacing)
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ColorGrid.Rows(2).Visible = True

        ' BackColor
        Try
            ColorGrid.Rows(4).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(AppState.DisplayState.ColumnSpacing)
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ColorGrid.Rows(4).Visible = True

        ' Custom Title ForeColor
        Try
            ColorGrid.Rows(6).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(AppState.DisplayState.MaxRows)
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ColorGrid.Rows(6).Visible = True

        ' Custom Title BackColor
        Try
            ColorGrid.Rows(8).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(AppState.DisplayState.MaxColumns)
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ColorGrid.Rows(8).Visible = True

        ' Rows 10 and 12 are made visible without any value being written to them here.
        ColorGrid.Rows(10).Visible = True

        ColorGrid.Rows(12).Visible = True

        ' Font Custom
        Try
            ' The value shows the font as text, while the Tag on the next line keeps the font
            ' object itself, so it can be read back without parsing the string.
            ColorGrid.Rows(1).Cells(_valueColumnIndex).Value = StringaFonte(DisplayControl.DisplayWindowManager.CurrentWindow.ControlFont)
            ColorGrid.Rows(1).Cells(_valueColumnIndex).Tag = DisplayControl.DisplayWindowManager.CurrentWindow.ControlFont
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ColorGrid.Rows(1).Visible = True

        ' Colore Custom
        Try
            ColorGrid.Rows(3).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(DisplayControl.DisplayWindowManager.CurrentWindow.CustomValueForecolor)
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ColorGrid.Rows(3).Visible = True

        ' Background Custom
        Try
            ColorGrid.Rows(5).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(DisplayControl.DisplayWindowManager.CurrentWindow.CustomValueBackcolor)
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ColorGrid.Rows(5).Visible = True

        ' Colore testo titolo
        Try
            ColorGrid.Rows(7).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitleForeColor)
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ColorGrid.Rows(7).Visible = True

        ' Colore background titolo
        Try
            ColorGrid.Rows(9).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitleBackColor)
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ColorGrid.Rows(9).Visible = True

        ' Posizione titolo
        ColorGrid.Rows(11).Cells(_valueColumnIndex).ReadOnly = False
        ' The combo index comes directly from CustomTitlePosition. A position outside the item
        ' list throws and is only logged, leaving the cell unchanged.
        Try
            ColorGrid.Rows(11).Cells(_valueColumnIndex).Value = DirectCast(ColorGrid.Rows(11).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(DisplayControl.DisplayWindowManager.CurrentWindow.CustomTitlePosition).ToString
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ColorGrid.Rows(11).Visible = True


        ' Posizione testo ausiliario
        ColorGrid.Rows(13).Cells(_valueColumnIndex).ReadOnly = False
        Try
            ColorGrid.Rows(13).Cells(_valueColumnIndex).Value = DirectCast(ColorGrid.Rows(13).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(DisplayControl.DisplayWindowManager.CurrentWindow.CustomAuxiliaryTextPosition).ToString
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ColorGrid.Rows(13).Visible = True

#Region " Command "
        ' Abilitazione Comando
        CommandGrid.Rows(0).Cells(_valueColumnIndex).ReadOnly = False
        Try
            ' The command cells are made editable before loading, so the user can change the
            ' loaded value.
            CommandGrid.Rows(0).Cells(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.CommandEnabled
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        CommandGrid.Rows(0).Visible = True

        ' Comando ON
        CommandGrid.Rows(1).Cells(_valueColumnIndex).ReadOnly = False
        Try
            CommandGrid.Rows(1).Cells(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.CommandValue_ON
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try

        ' Comando OFF
        CommandGrid.Rows(2).Cells(_valueColumnIndex).ReadOnly = False
        Try
            CommandGrid.Rows(2).Cells(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.CommandValue_OFF
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
        ' The ON and OFF value rows are shown only when BitSequence is the empty string. They are
        ' never set visible unconditionally.
        CommandGrid.Rows(1).Visible = CBool(DisplayControl.DisplayWindowManager.CurrentWindow.BitSequence = "")
        CommandGrid.Rows(2).Visible = CBool(DisplayControl.DisplayWindowManager.CurrentWindow.BitSequence = "")

        ' TipoColore
        CommandGrid.Rows(3).Cells(_valueColumnIndex).Value = DirectCast(CommandGrid.Rows(3).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(CType(DisplayControl.DisplayWindowManager.CurrentWindow.CommandImage_Type, Integer)).ToString
        CommandGrid.Rows(3).Visible = True

        ' Coda di comando
        CommandGrid.Rows(4).Cells(_valueColumnIndex).Value = DirectCast(CommandGrid.Rows(4).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(DisplayControl.DisplayWindowManager.CurrentWindow.CommandShortCutIndex).ToString
        CommandGrid.Rows(4).Visible = True

        ' Tonalita' comando
        CommandGrid.Rows(5).Cells(_valueColumnIndex).Tag = DisplayControl.DisplayWindowManager.CurrentWindow.CommandHue
        CommandGrid.Rows(5).Visible = True

        ' Tonalita' comando (testo)
        CommandGrid.Rows(6).Cells(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.CommandHue.ToString
        CommandGrid.Rows(6).Visible = True

        ' Called only after all command rows have their values and visibility, so it can adjust
        ' the final state of those rows.
        UpdateRowVisibility()

#End Region

        ' Runs after the scaling rows were made visible above, so it can hide those that do not
        ' apply to the current bit sequence.
        VisibilityParametriScalaturaInFunzioneDellaBitSequence()

        ' SliderGrid may be Nothing. In that case the whole slider section is skipped and only the
        ' resizing below runs.
        If SliderGrid IsNot Nothing Then

            ' Gestione slider personalizzata
            SliderGrid.Rows(0).Cells(_valueColumnIndex).ReadOnly = False
            Try
                SliderGrid.Rows(0).Cells(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.CustomSliderManagement
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            SliderGrid.Rows(0).Visible = True

            ' slider abilitato
            SliderGrid.Rows(1).Cells(_valueColumnIndex).ReadOnly = False
            Try
                SliderGrid.Rows(1).Cells(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.SliderEnabled
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            ' Rows 1 to 4 follow CustomSliderManagement, so with custom management off only row 0
            ' stays visible.
            SliderGrid.Rows(1).Visible = DisplayControl.DisplayWindowManager.CurrentWindow.CustomSliderManagement

            ' disabilitazione slider non automatico
            SliderGrid.Rows(2).Cells(_valueColumnIndex).ReadOnly = False
            Try
                SliderGrid.Rows(2).Cells(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.SliderNonAutomaticDisabling
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            SliderGrid.Rows(2).Visible = DisplayControl.DisplayWindowManager.CurrentWindow.CustomSliderManagement

            ' Massima variazione
            SliderGrid.Rows(3).Cells(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.SliderMaximumPercentageChange.ToString
            SliderGrid.Rows(3).Visible = DisplayControl.DisplayWindowManager.CurrentWindow.CustomSliderManagement

            ' Applica variazione istantaneamente
            SliderGrid.Rows(4).Cells(_valueColumnIndex).ReadOnly = False
            Try
                SliderGrid.Rows(4).Cells(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.SliderChangeInstantlyApplied
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
            SliderGrid.Rows(4).Visible = DisplayControl.DisplayWindowManager.CurrentWindow.CustomSliderManagement

            ' Visibility campi custom slider in base all'abilitazione della gestione personalizzata
            RegolaVisibilityCampiCustomSliderInBaseAAbilitazioneGestionePersonalizzata()

        End If

        ' Aggiorna larghezza minima colonne
        GeneralGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        GeneralGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        ScalingGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        ScalingGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        ColorGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        ColorGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        CommandGrid.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        CommandGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

    End Sub

#End Region

End Class
End Namespace
