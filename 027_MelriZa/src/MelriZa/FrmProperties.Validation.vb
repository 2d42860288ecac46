' Checks the values a user has typed into the property grids of the details dialog for the current
' display window, and puts back the stored value in a cell whose new content fails a check.
' Validazione first returns early when several items are selected or when it is already running,
' then checks the bit sequence, then branches on the window's control type to check the memory
' address, size, representation, bit index or potentiometer limits. Each failed check restores one
' cell and jumps to ESCI, so at most one cell is restored per call and all later steps are
' skipped. When every check passes and GeneralGrid row 2 holds True, the custom title, scaling,
' format, colors and calibration default are reloaded from the Dtb values and shown again, and
' then field visibility is adjusted.
Imports GallaNor.CommonModuleAC
Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar.SuperGrid
Imports DevComponents.DotNetBar
Imports DevComponents.Editors
Imports BRISATIXBaseClassLibrary.FormAndControl
Imports System.Runtime.InteropServices.Marshal
Imports GallaNor.EvneZa
Imports DevComponents.DotNetBar.Controls
Imports IxneLor.FormAndControlModule
Imports LandaVik.StringModule

Namespace MelriZa
Partial Public Class FrmProperties
    Inherits DevComponents.DotNetBar.Metro.MetroForm

#Region "Validazione lato dati"

    ''' <summary>
    ''' Works on the grid rows of the window returned by DisplayWindowManager.CurrentWindow, reading
    ''' and writing cells in _valueColumnIndex by fixed row numbers, so moving a row in any grid
    ''' changes which value each check sees.
    ''' </summary>
    Public Sub Validazione(ByVal finestra As Integer, ByRef cancel As Boolean)

        ' Returns before IsValidating is set, so this exit leaves the flag as it was.
        If AppState.DisplayState.DisplayForms(DisplayControl.DisplayWindowManager.CurrentWindow.windowindex).CountSelected() > 1 Then Exit Sub

        ' A call made while a validation is already running returns here without doing anything.
        If IsValidating Then Exit Sub

        ' From here on, every exit goes through the ESCI label, which is the only place the flag
        ' is cleared again.
        IsValidating = True


#Region "GenerateBitIndex"

        ' The bit sequence is checked only while row 0 of ScalingGrid is enabled; when
        ' BitSequenceOk rejects the text, the window's stored BitSequence is written back.
        If EnabledRow(ScalingGrid, 0) Then

            Dim TestoNuovo As String = StringaNonNull(ScalingGrid.Rows(0).Cells(_valueColumnIndex).Value) 'rigaQty

            If Not BitSequenceOk(TestoNuovo) Then
                ScalingGrid.Rows(0).Cells(_valueColumnIndex).Value = DisplayControl.DisplayWindowManager.CurrentWindow.BitSequence 'rigaQty
                GoTo ESCI
            End If

        End If

#End Region


        With DisplayControl.DisplayWindowManager.CurrentWindow

            ' The cases test .tipo against values from two enumerations. The first two cases and
            ' the two output cases have no body, so those types go straight on to the row 2 step.
            Select Case .tipo
                Case Is = enTypeOfControlForDetailsDialogBox.DetailsCheckBox
                Case Is = enTypeOfControlForDetailsDialogBox.DetailsReadOnlyRichiestaStato_CheckBox
                Case Is = enTypeOfControlForDetailsDialogBox.DetailsReadOnlyTextBox
#Region "Contenuto codice x campo memory address"
                    Dim VarSource As String

                    ' When the address text is rejected, it is rebuilt from the stored source. For
                    ' example, static table index 12 gives "*12" (Str adds a leading space that
                    ' Trim removes), address 4096 gives "0x1000", and a factory block gives its
                    ' name.
                    If Not Contenuto_memadr_ok() Then
                        VarSource = ""
                        With .VarAddressAndSize.VarSource
                            Select Case .Type
                                Case LandaVik.LorneNex.AddressType.StaticTableIndex
                                    VarSource = "*" & Trim(Str(.StaticTableIndex))
                                Case LandaVik.LorneNex.AddressType.MemoryAddress
                                    VarSource = "0x" & Hex(.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue)
                                Case LandaVik.LorneNex.AddressType.FactoryBlock
                                    VarSource = .FactoryName
                            End Select
                        End With
                        GeneralGrid.Rows(3).Cells(_valueColumnIndex).Value = VarSource
                        GoTo ESCI
                    End If
#End Region
#Region "SizeByte"
                    '  4   SizeByte
                    Dim Longrowvar As Integer = CInt(GeneralGrid.Rows(4).Cells(_valueColumnIndex).Value)
#End Region
#Region "TipoRappresentazione"
                    ' Row 10 of ScalingGrid is a combo box; by the inline comments, items 0 and 1
                    ' are the unsigned and signed choices, and the selected text is matched
                    ' against them.
                    Dim TipoRapprValore As String = CStr(ScalingGrid.Rows(10).Cells(_valueColumnIndex).Value) '10
                    If TipoRapprValore = CStr(CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(0)) Then ' unsigned
                        ' The Then branch is empty, so sizes 3, 5, 6 and 7 take the Else branch
                        ' and turn both cells red. The GoTo skips the white reset. For example,
                        ' size 4 leaves both cells white, while size 6 marks them red.
                        If Longrowvar <> 3 AndAlso (Longrowvar < 5 OrElse Longrowvar > 7) Then
                        Else
                            CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Style.BackColor = Color.Red
                            GeneralGrid.Rows(4).Cells(_valueColumnIndex).Style.BackColor = Color.Red
                            GoTo jump0
                        End If
                        CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Style.BackColor = Color.White
                        GeneralGrid.Rows(4).Cells(_valueColumnIndex).Style.BackColor = Color.White
jump0:
                    ElseIf TipoRapprValore = CStr(CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(1)) Then ' signed
                        If Longrowvar <> 3 AndAlso (Longrowvar < 5 OrElse Longrowvar > 7) Then
                        Else
                            CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Style.BackColor = Color.Red
                            GeneralGrid.Rows(4).Cells(_valueColumnIndex).Style.BackColor = Color.Red
                            GoTo jump1
                        End If
                        CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Style.BackColor = Color.White
                        GeneralGrid.Rows(4).Cells(_valueColumnIndex).Style.BackColor = Color.White
jump1:
                    Else
                        CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Style.BackColor = Color.White
                        GeneralGrid.Rows(4).Cells(_valueColumnIndex).Style.BackColor = Color.White
                    End If

                    ' The float choice (item 6) exists only when the combo has at least seven
                    ' items. Because this runs after the block above, it decides the final color:
                    ' float with size 2 ends red, and float with size 4 or 8 ends white.
                    If CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items.Count >= 7 Then

                        If CStr(ScalingGrid.Rows(10).Cells(_valueColumnIndex).Value) = CStr(CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(6)) Then ' float
                            Select Case Longrowvar
                                Case 4, 8
                                    CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Style.BackColor = Color.White
                                    GeneralGrid.Rows(4).Cells(_valueColumnIndex).Style.BackColor = Color.White
                                Case Else

                                    CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Style.BackColor = Color.Red
                                    GeneralGrid.Rows(4).Cells(_valueColumnIndex).Style.BackColor = Color.Red
                            End Select
                        End If
                    End If
#End Region
                Case Is = enTypeOfControlForDetailsDialogBox.DetailsComboBitIndexControl
#Region "Contenuto codice x campo memory address"
                    Dim VarSource As String

                    If Not Contenuto_memadr_ok() Then
                        VarSource = ""
                        With .VarAddressAndSize.VarSource
                            Select Case .Type
                                Case LandaVik.LorneNex.AddressType.StaticTableIndex
                                    VarSource = "*" & Trim(Str(.StaticTableIndex))
                                Case LandaVik.LorneNex.AddressType.MemoryAddress
                                    VarSource = "0x" & Hex(.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue)
                                Case LandaVik.LorneNex.AddressType.FactoryBlock
                                    VarSource = .FactoryName
                            End Select
                        End With
                        GeneralGrid.Rows(3).Cells(_valueColumnIndex).Value = VarSource
                        GoTo ESCI
                    End If
#End Region
#Region "Size dato binario"
                    '5 Size dato binari
                    Dim SizeBinario As String
                    ' Row 5 holds the size of the binary value as text.
                    SizeBinario = CStr(GeneralGrid.Rows(5).Cells(_valueColumnIndex).Value)

                    Dim Lastcharacter As Boolean
                    Dim SizeBinInDecimale As Integer

                    Try
                        ' ValTollerante_BinEsaDecSeparatori parses binary, hex or decimal text
                        ' with separators. Any exception leaves 0, which fails the range test
                        ' below and so restores the stored size.
                        SizeBinInDecimale = CInt(ValTollerante_BinEsaDecSeparatori(SizeBinario, Lastcharacter))
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        SizeBinInDecimale = 0
                    End Try

                    ' Only sizes from 1 to 1024 are accepted; anything else is replaced by the
                    ' window's CustomSize.
                    If SizeBinInDecimale < 1 Or SizeBinInDecimale > 1024 Then

                        GeneralGrid.Rows(5).Cells(_valueColumnIndex).Value = Trim(Str(.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown))) 'rigaBitDimens
                        GoTo ESCI
                    End If
#End Region
#Region "Validaz campi Led+comp"
                ' This case compares .tipo with a value of enTypeOfControlForDetailsDialogBit
                ' rather than enTypeOfControlForDetailsDialogBox.
                Case Is = enTypeOfControlForDetailsDialogBit.comp
#Region "Validazione BitIndex"
                    Dim TestoNuovo As Integer
                    Try
                        ' Val reads the leading number of the text; if CInt then throws, the
                        ' stored BitIndex is used instead.
                        TestoNuovo = CInt(Val(BitGrid.Rows(7).Cells(_valueColumnIndex).Value)) 'rigaBitIndex
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        TestoNuovo = CInt(.BitIndex)
                    End Try


                    ' The text must be exactly the integer's own form. "3.5" becomes 4 (CInt
                    ' rounds half to even), "07" becomes 7 and "abc" becomes 0; each differs from
                    ' the trimmed text, so the stored index is written back.
                    If CStr(TestoNuovo).Trim <> CStr(BitGrid.Rows(7).Cells(_valueColumnIndex).Value).Trim Then 'rigaBitIndex
                        BitGrid.Rows(7).Cells(_valueColumnIndex).Value = .BitIndex 'rigaBitIndex
                        GoTo ESCI
                    End If

                    ' The index must lie from 0 to 31. For example, 32 or -1 passes the text test
                    ' above but is restored here.
                    If TestoNuovo <> Val(BitGrid.Rows(7).Cells(_valueColumnIndex).Value) Or TestoNuovo < 0 Or TestoNuovo > 31 Then 'rigaBitIndex
                        BitGrid.Rows(7).Cells(_valueColumnIndex).Value = .BitIndex 'rigaBitIndex
                        GoTo ESCI
                    End If
#End Region
                    ' Runs only after the bit index has passed both checks.
                    VerificaAttivazioneCampiLedInBaseAtipoDiconfronto(DisplayControl.DisplayWindowManager.CurrentWindow)

#End Region

#Region "Validaz campi sensore pot"
                Case Is = enTypeOfControlForDetailsDialogBit.evPotKnob
#Region "Validazione Minimo diverso da Max da Strutturale"
                    Dim PotMinScaledScaledDouble As Double
                    Dim PotMaxScaledScaledDouble As Double
                    ' The structural minimum and maximum are turned into engineering values
                    ' through ServerNodes(0): ForcePositive first, then Bintoing_X, both using the
                    ' current window.
                    PotMinScaledScaledDouble = App.Devices.MdiController.ServerNodes(0).ECTCommObj.Bintoing_X(App.Devices.MdiController.ServerNodes(0).ECTCommObj.ForcePositive(.PotMinStrutturale_ING_scaled, DisplayControl.DisplayWindowManager.CurrentWindow), DisplayControl.DisplayWindowManager.CurrentWindow)
                    PotMaxScaledScaledDouble = App.Devices.MdiController.ServerNodes(0).ECTCommObj.Bintoing_X(App.Devices.MdiController.ServerNodes(0).ECTCommObj.ForcePositive(.PotMaxStrutturale_ING_scaled, DisplayControl.DisplayWindowManager.CurrentWindow), DisplayControl.DisplayWindowManager.CurrentWindow)
                    Dim Name1 As Double
                    Dim Name2 As Double
                    Dim Name3 As Double
                    Name1 = Val(CalibrationGrid.Rows(3).Cells(_valueColumnIndex).Value)
                    Name2 = Val(CalibrationGrid.Rows(5).Cells(_valueColumnIndex).Value)
                    Name3 = Val(CalibrationGrid.Rows(7).Cells(_valueColumnIndex).Value)
                    ' Row 3 is the lower limit, row 5 the upper limit and row 7 must lie between
                    ' them; tolleranzadouble lets each comparison overshoot slightly. For example,
                    ' if row 3 holds -1 while the structural minimum is 0 and the tolerance is
                    ' below 1, row 3 is reset to "0".
                    If Name1 + tolleranzadouble < PotMinScaledScaledDouble Then
                        CalibrationGrid.Rows(3).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(PotMinScaledScaledDouble, 10, ".")
                        GoTo ESCI
                    End If
                    If Name2 - tolleranzadouble > PotMaxScaledScaledDouble Then
                        CalibrationGrid.Rows(5).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(PotMaxScaledScaledDouble, 10, ".")
                        GoTo ESCI
                    End If
                    ' A row 7 value below row 3 is reset to the structural minimum, not to the
                    ' value in row 3; the next check does the same with the maximum.
                    If Name3 + tolleranzadouble < Name1 Then
                        'sminimo
                        CalibrationGrid.Rows(7).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(PotMinScaledScaledDouble, 10, ".")
                        GoTo ESCI
                    End If
                    If Name3 - tolleranzadouble > Name2 Then
                        'smassimo
                        CalibrationGrid.Rows(7).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(PotMaxScaledScaledDouble, 10, ".")
                        GoTo ESCI
                    End If
#End Region

#Region "Validazione Personalizz + formula"
                    ' For the first two representation choices, ComboDifference compares row 10
                    ' with row 9. Any other choice only marks row 10 red and does not stop the
                    ' method.
                    Dim TipoRapprValore As String = CStr(ScalingGrid.Rows(10).Cells(_valueColumnIndex).Value) '10 occhio conta altra riga
                    If TipoRapprValore = CStr(CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(0)) Then
                        ComboDifference(ScalingGrid, 10, 9)
                    ElseIf TipoRapprValore = CStr(CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Items(1)) Then
                        ComboDifference(ScalingGrid, 10, 9)
                    Else
                        CType(ScalingGrid.Rows(10).Cells(_valueColumnIndex), DataGridViewComboBoxCell).Style.BackColor = Color.Red
                    End If
#End Region
#End Region
#Region "Validaz campi output on off e pwm"
                Case Is = enTypeOfControlForDetailsDialogBit.OutOnOff
                Case Is = enTypeOfControlForDetailsDialogBit.OutPWM

#End Region

            End Select

            ' The reload below runs only when GeneralGrid row 2 converts to True; otherwise
            ' control jumps to salta.
            If CBool(GeneralGrid.Rows(2).Cells(_valueColumnIndex).Value) Then
            Else '2 personalizz
                GoTo salta
            End If

            ' Title and description are taken from the Dtb arrays at the current LanguageIndex and
            ' shown in GeneralGrid rows 8 and 10.
            .CustomTitle = .DtbTitle(AppState.DisplayState.LanguageIndex)
            GeneralGrid.Rows(8).Cells(_valueColumnIndex).Value = .CustomTitle '8
            .CustomDescription = .DtbDescription(AppState.DisplayState.LanguageIndex)
            GeneralGrid.Rows(10).Cells(_valueColumnIndex).Value = .CustomDescription '10
            ' Rows 2, 4, 6 and 8 of ScalingGrid show G1, O1, G2 and O2, each formatted by
            ' NUM_to_STRINGA_decimali_significativi with "." as the decimal separator.
            ScalingGrid.Rows(2).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(.DtbScaling.G1, 10, ".")
            ScalingGrid.Rows(6).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(.DtbScaling.G2, 10, ".")
            ScalingGrid.Rows(4).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(.DtbScaling.O1, 10, ".")
            ScalingGrid.Rows(8).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(.DtbScaling.O2, 10, ".")
            ' CustomScaling becomes the result of DtbScaling.Clone; the calibration default
            ' further down is converted with this object.
            .CustomScaling = CType(.DtbScaling.Clone, GallaNor.ScaleConverter)
            .RepresentationAndControlType = .DtbRepresentationAndControlType
            '10
            ScalingGrid.Rows(10).Cells(_valueColumnIndex).Value = ScalingGrid.Rows(9).Cells(_valueColumnIndex).Value
            .CustomFormat = .DtbFormat
            ScalingGrid.Rows(12).Cells(_valueColumnIndex).Value = .DtbFormat
            .CustomAuxiliaryText = .DtbAuxiliaryText
            ScalingGrid.Rows(14).Cells(_valueColumnIndex).Value = .DtbAuxiliaryText

            ' ColorGrid can be Nothing. When present, each of the four custom colors is set from a
            ' DisplayState field and shown as the back color of its row (7, 9, 3 and 5).
            If (ColorGrid IsNot Nothing) Then
                .CustomTitleForeColor = AppState.DisplayState.MaxRows 'mTitleForecolor
                ColorGrid.Rows(7).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(.CustomTitleForeColor)
                .CustomTitleBackColor = AppState.DisplayState.MaxColumns 'mTitleBackcolor
                ColorGrid.Rows(9).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(.CustomTitleBackColor)
                .CustomValueForecolor = AppState.DisplayState.RowSpacing 'mValueFrcolor
                ColorGrid.Rows(3).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(.CustomValueForecolor)
                .CustomValueBackcolor = AppState.DisplayState.ColumnSpacing 'mValueBckcolor
                ColorGrid.Rows(5).Cells(_valueColumnIndex).Style.BackColor = GetNETColorFromInt(.CustomValueBackcolor)
            End If

            If (CalibrationGrid IsNot Nothing) Then
                ' bck is the byte count for this potentiometer variable, found from the window and
                ' the variable's descriptor; it sizes the binary-to-engineering conversion below.
                Dim bck As Integer = App.Devices.MdiController.ServerNodes(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(DisplayControl.DisplayWindowManager.CurrentWindow, App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(.DbMisBasePuro_get()).ElfOriented)
                .CustomDatoDefaultInBinario_positivo = .DtbDatoDefaultInBinario_positivo
                ' The binary default is converted with CustomScaling, using bck and the signedness
                ' of the representation type, then formatted into row 7.
                CalibrationGrid.Rows(7).Cells(_valueColumnIndex).Value = NUM_to_STRINGA_decimali_significativi(.CustomScaling.BintoingDouble_X(.CustomDatoDefaultInBinario_positivo, bck, GallaNor.EvneZa.IsSigned(.RepresentationAndControlType)), 10, ".")
                .CustomPotSpedDefaultSeDisab = .DtbPotSpedDefaultSeDisab
                ' Row 9 is a boolean cell: True only when CustomPotSpedDefaultSeDisab equals 1.
                CalibrationGrid.Rows(9).Cells(_valueColumnIndex).Value = (.CustomPotSpedDefaultSeDisab = 1)
            End If
        End With

' Reached after the reload or when row 2 is False; paths that fail a check jump past this point to
' ESCI.
salta:

        ' Field visibility is adjusted only when no check failed.
        RegolaVisibilityCampiCustomSliderInBaseAAbilitazioneGestionePersonalizzata()

ESCI:


        ' Clearing the flag here lets the next call validate again.
        IsValidating = False


    End Sub

#End Region

End Class
End Namespace
