' Loads one vector calibration object into the editor's filter grid and shows its monotonicity
' error state. Grid row 0 gets the breakpoint axis and row 1 gets the vector values.
' LoadCalibrationTable resets the grid, reads the object descriptor and fills both rows. The axis
' comes either from stored bytes or from a step built from the axis scaling, depending on
' RangeCorrectionModeForEquiSpacedBP. Raw bytes are copied into ContentArray's displayed and
' default arrays. The method then sets toolbar and animation state and ends with
' UpdateErrorDisplay. All state is reached through ApplicationState.Calibrations(e) and
' ApplicationState.CalibrationEditors(e), so e must index both collections and m must index
' OGGETTI_ARRAY of that calibration.
Imports TalvaLor
Imports GallaNor
Imports LandaVik
Imports System.Runtime.InteropServices
Imports System.Environment
Imports App.State
Imports App.Data
Imports App.Highlight
Imports App.Menus
Imports BpGridLayout
Imports CalibrationGrid

Namespace CalibrationGrid2
Partial Module CalibrationGridModule

    ''' <summary>
    ''' When flag is True, only the final ResetMemoMatrix and UpdateToolbarState calls are skipped;
    ''' everything else runs the same way.
    ''' </summary>
    Public Sub LoadCalibrationTable(ByVal e As Int32, ByVal m As Int32, Optional ByVal flag As Boolean = False)

        ' ProtonicReversal becomes True only when PageIndex is 1 and False for any other page.
        ApplicationState.CalibrationEditors(e).Grid_Filter.ProtonicReversal = (ApplicationState.PageIndex = 1)
        HideGridFilter(e)
        SetBp3dLabel(e, False, "", "")
        ' The height is 0 whatever ScaleY is, since 0.0F times any scale is still 0.
        ApplicationState.CalibrationEditors(e).LayOutVettore.RowStyles(0).Height = 0.0F * ApplicationState.ScaleY
        ApplicationState.CalibrationEditors(e).LayOutVettore.Refresh()

        ' ReadCalibrationObject and ClearAnimationChannels run before the descriptor is taken from
        ' OGGETTI_ARRAY and before any cell is written.
        ReadCalibrationObject(e, m)
        ClearAnimationChannels(e)

        Dim cosa2saRef As OggettoDescrittoreClassFromDatabase
        Dim k0 As Int32
        Dim comparisonResult As Boolean

        ' riga(3) drives grid row 0 (name, scaling, animation reference) and riga(2) drives grid
        ' row 1, as the cell writes below show.
        cosa2saRef = ApplicationState.Calibrations(e).OGGETTI_ARRAY(m)

        UpdateBpsCount(e, 1, cosa2saRef.Bp1Count, cosa2saRef.riga(2).Format)

        ResetFilterHeaderHeight(e)

        ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(0, 0, LorneNex.COLORE_VALORI)
        ' The name is trimmed and then padded with one space on each side, so "  RPM" is shown as
        ' " RPM ".
        Dim testo As String = " " & Trim(cosa2saRef.riga(3).VarName) & " "
        ApplicationState.CalibrationEditors(e).Grid_Filter.SetCelltext(0, 0, testo, "")

        ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(1, 0, LorneNex.COLORE_VALORI)
        testo = " " & Trim(cosa2saRef.riga(2).VarName) & " "
        ApplicationState.CalibrationEditors(e).Grid_Filter.SetCelltext(1, 0, testo, "")

        StartupModule.ContentArray.Dimensioni_vettore_visualizzato(1, cosa2saRef.Bp1Count, ApplicationState.Calibrations(e).GridTotRows, ApplicationState.Calibrations(e).GridTotCols)

        ResetCellValues(e)
        ColorGridHeaders(e, m)

        With cosa2saRef
            ' k0 is the offset of the value bytes from byte_inizio.QByte. Mode 0 stores the axis
            ' bytes first, so k0 is Bp1Count. Modes 1 to 3 compute the axis and store no axis
            ' bytes, so k0 is 0.
            Select Case cosa2saRef.RangeCorrectionModeForEquiSpacedBP
                Case 0
                    ' en consentie l editione de la BP

                    ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"), Not ApplicationState.Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag)
                    ' In mode 0, BUTTON04 is visible only when the calibration is not read-only;
                    ' modes 1 to 3 always hide it.
                    HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"))

                    ApplicationState.Calibrations(e).BPModificabileNelVettoreCorrente = True
                    Dim accessvalue As Byte
                    Dim x As Double

                    For y2 As Int32 = 0 To .Bp1Count - 1

                        Try
                            ' One byte is read per breakpoint from QByte + y2. An out-of-range
                            ' index is caught and replaced by 0, so the loop still fills every
                            ' column.
                            accessvalue = ApplicationState.Calibrations(e).Calibration_0based_Array(.byte_inizio.QByte + y2)
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                            accessvalue = 0
                        End Try

                        x = ScaleRawValue(accessvalue, .riga(3), .BytesSingolaVar, .Signed)

                        ' Column y2 + 1 is used because column 0 holds the row name. Displayed and
                        ' default arrays start out equal.
                        StartupModule.ContentArray.Vettore_visualizzato(e, 0, y2 + 1) = accessvalue
                        StartupModule.ContentArray.Vettore_default(e, 0, y2 + 1) = accessvalue

                        WriteCellValue(e, 0, y2 + 1, x, m, 3)
                    Next y2

                    k0 = .Bp1Count

                Case 1 ' espressione esplicita
                    ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"), False)
                    HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"))

                    ApplicationState.Calibrations(e).BPModificabileNelVettoreCorrente = False
                    Dim MaxX As Double
                    Dim deltaX As Double
                    Dim x As Double

                    ' MaxX caps the axis at the scaled value of raw 255 for the variable's real
                    ' width and sign. The step itself is built from the 1-byte unsigned range of
                    ' raw 0 to raw 255.
                    MaxX = .riga(3).Scaling.BintoingDouble_X(255, .BytesSingolaVar, .Signed)
                    deltaX = .riga(3).Scaling.BintoingDouble_X(255, 1, False) - .riga(3).Scaling.BintoingDouble_X(0, 1, False)

                    ' With scaled 0 = 0, scaled 255 = 100 and Bp1Count = 4, deltaX is 25. The
                    ' first point starts one step in, so the axis is 25, 50, 75, 100.
                    deltaX = deltaX / .Bp1Count

                    x = .riga(3).Scaling.BintoingDouble_X(0, 1, False) + deltaX

                    For y1 As Int32 = 0 To .Bp1Count - 1

                        ' Clamping keeps a point that accumulated past MaxX at MaxX rather than
                        ' beyond it.
                        If x > MaxX Then
                            x = MaxX
                        End If

                        WriteCellValue(e, 0, y1 + 1, x, m, 3)
                        x = x + deltaX
                    Next y1
                    ' Values start right at QByte because no axis bytes are stored in this mode.
                    k0 = 0

                Case 2 ' espressione explicita
                    ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"), False)
                    HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"))

                    ApplicationState.Calibrations(e).BPModificabileNelVettoreCorrente = False
                    Dim MaxX As Double
                    Dim deltaX As Double
                    Dim x As Double

                    MaxX = .riga(3).Scaling.BintoingDouble_X(255, .BytesSingolaVar, .Signed)
                    deltaX = .riga(3).Scaling.BintoingDouble_X(255, 1, False) - .riga(3).Scaling.BintoingDouble_X(0, 1, False)

                    ' Same step as mode 1, but x starts at the scaled value of raw 0. With 0 to
                    ' 100 and 4 breakpoints, the axis is 0, 25, 50, 75, so the top end is never
                    ' reached.
                    deltaX = deltaX / .Bp1Count

                    x = .riga(3).Scaling.BintoingDouble_X(0, 1, False)

                    For y1 As Int32 = 0 To .Bp1Count - 1

                        If x > MaxX Then
                            x = MaxX
                        End If

                        WriteCellValue(e, 0, y1 + 1, x, m, 3)
                        x = x + deltaX
                    Next y1

                    k0 = 0

                Case 3 ' espressione implicita
                    ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"), False)
                    HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"))

                    ApplicationState.Calibrations(e).BPModificabileNelVettoreCorrente = False
                    Dim MaxX As Double
                    Dim deltaX As Double
                    Dim x As Double

                    MaxX = .riga(3).Scaling.BintoingDouble_X(255, .BytesSingolaVar, .Signed)
                    deltaX = .riga(3).Scaling.BintoingDouble_X(255, 1, False) - .riga(3).Scaling.BintoingDouble_X(0, 1, False)

                    ' Dividing by Bp1Count - 1 puts both ends on the axis. With 0 to 100 and 4
                    ' breakpoints, deltaX is 33.33 and the axis is 0, 33.3, 66.7, 100. With
                    ' Bp1Count 1, the Double division gives no exception and only the start value
                    ' is written.
                    deltaX = deltaX / (.Bp1Count - 1)

                    x = .riga(3).Scaling.BintoingDouble_X(0, 1, False)

                    For y1 As Int32 = 0 To .Bp1Count - 1

                        If x > MaxX Then
                            x = MaxX
                        End If

                        WriteCellValue(e, 0, y1 + 1, x, m, 3)
                        x = x + deltaX
                    Next y1

                    k0 = 0

            End Select

            ' Value bytes sit at QByte + k0 + y. With QByte 100 and Bp1Count 4, mode 0 reads
            ' values from 104 to 107 after axis bytes 100 to 103; other modes read from 100 to
            ' 103.
            For y As Int32 = 0 To .Bp1Count - 1
                Dim accessvalue As Byte

                Try
                    accessvalue = ApplicationState.Calibrations(e).Calibration_0based_Array(.byte_inizio.QByte + y + k0)
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                    accessvalue = 0
                End Try


                Dim x As Double

                x = ScaleRawValue(accessvalue, .riga(2), .BytesSingolaVar, .Signed)

                StartupModule.ContentArray.Vettore_visualizzato(e, 1, y + 1) = accessvalue
                StartupModule.ContentArray.Vettore_default(e, 1, y + 1) = accessvalue

                ' The last argument matches the riga index whose scaling produced x: 3 for the
                ' axis row, 2 for the value row.
                WriteCellValue(e, 1, y + 1, x, m, 2)

            Next

            'Elimino i colori di default grigi dei miie venicoli 
            For y As Int32 = 1 To .Bp1Count
                ' Colours cover columns 1 to Bp1Count, the same columns written above: header
                ' colour on the axis row, value colour on the value row.
                ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(0, y, LorneNex.COLORE_INTESTAZIONI)
            Next

            For y As Int32 = 1 To .Bp1Count
                ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(1, y, LorneNex.COLORE_VALORI)
            Next

            ' GiaLetto is set only after both rows and their colours are filled.
            .GiaLetto = True

        End With

        SetBpsInEditPhase(e, False)

        If Not IsVectorFlagSet(e) Then
            SetArrayCalibrationView(e, True)
        End If

        UpdateObjectLabel(e, m)
        ApplicationState.CalibrationEditors(e).InfoAssiCondivisi.Text = ""
        ' This scrolls the grid so the first breakpoint column is shown.
        ApplicationState.CalibrationEditors(e).Grid_Filter.SetFirstDisplayedBp1(1)

        GridCalibration.RefreshBreakpointVisibility(e, m, True, False)

        ApplicationState.Calibrations(e).MEMO_indice_oggetto_modificato = 0
        UpdateToolbarButtons(e, m)

        ' After loading, BUTTON11 is always shown and BUTTON12, 13, 14 and 21 are always hidden.
        ' BUTTON03 is visible unless read-only but starts disabled.
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON11"), True)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON12"), False)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON13"), False)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON14"), False)
        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON21"), False)

        ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON03"), Not ApplicationState.Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag)
        ApplicationState.CalibrationEditors(e).SetToolbarItemEnable(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON03"), False)

        Dim extern_animation_referenceConfig As String
        ' The animation reference name comes from the axis row descriptor, riga(3).
        extern_animation_referenceConfig = ApplicationState.Calibrations(e).OGGETTI_ARRAY(m).riga(3).ReferenceChannelStatTabOFactoryName


        ' Animation is enabled for TabelType 0, or for TabelType 1 when StoElfNameValidoRigido
        ' accepts channel 1's base name against the reference. Or and And do not short-circuit, so
        ' StoElfNameValidoRigido is evaluated even when TabelType is 0.
        If ApplicationState.Calibrations(e).BasicCalibrationInfo.TabelType = 0 Or (ApplicationState.Calibrations(e).BasicCalibrationInfo.TabelType = 1 _
           And ApplicationState.Calibrations(e).ECTCommObj.StoElfNameValidoRigido(ApplicationState.Calibrations(e).CanaliAnimazioni(1).DbMisBasePuro_get(), extern_animation_referenceConfig)) Then
            ' extern_animation_referenceOK is set before the row-height and button refresh calls
            ' that follow in each branch.
            ApplicationState.Calibrations(e).extern_animation_referenceOK = True
            UpdateTableRowHeight(e)
            SetAnimationActive(e, True)
            SetAnimationAvailable(e, True)
            CalibrationCommands.RefreshButtonVisibility(e)

        Else
            ApplicationState.Calibrations(e).extern_animation_referenceOK = False
            UpdateTableRowHeight(e)
            SetAnimationActive(e, False)
            SetAnimationAvailable(e, False)
            CalibrationCommands.RefreshButtonVisibility(e)
        End If

        ' The remembered breakpoint positions are reset to 0 for the new object.
        ApplicationState.Calibrations(e).LastBp2_trovato = 0
        ApplicationState.Calibrations(e).LastBp1_trovato = 0

        ' All three animation channels (indexes 0, 1 and 2) have their variable source
        ' reinitialised before the chart layout is updated.
        ApplicationState.Calibrations(e).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize()
        ApplicationState.Calibrations(e).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
        ApplicationState.Calibrations(e).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()
        UpdateChartLayout(e, m)

        ' comparisonResult is declared without assignment, so it is passed in as False.
        ColorizeComparison(e, True, comparisonResult, False)

        ApplicationState.Calibrations(e).LastDatoX_Grid(1) = ""
        ApplicationState.Calibrations(e).LastDatoX_Grid(2) = ""
        ' The header cell colour at position (0, 0) is set to the value colour.
        StartupModule.ContentArray.Vettore_colori(e, 0, 0) = LorneNex.COLORE_VALORI

        If Not flag Then

            ResetMemoMatrix(e)

            UpdateToolbarState(e, m)

        End If
        ' This call passes flag False regardless of the flag given to LoadCalibrationTable.
        UpdateErrorDisplay(e, m, False)


    End Sub

    ''' <summary>
    ''' Both monotonicity flags start False and are then handed to ComputeMonotonicityFlags with
    ''' flag. The error row is hidden only if both end True.
    ''' </summary>
    Public Sub UpdateErrorDisplay(ByVal e As Int32, ByVal m As Int32, ByVal flag As Boolean)
        Dim temp_MinFromTo As Boolean = False
        Dim temp_MaxFromTo As Boolean = False
        GridCalibration.ComputeMonotonicityFlags(e, m, flag, temp_MinFromTo, temp_MaxFromTo)
        If (temp_MinFromTo = False Or temp_MaxFromTo = False) Then
            ' The last Grid_layout row opens to 25 scaled units to show the error label, and is
            ' set to 0 height in the other branch.
            ApplicationState.CalibrationEditors(e).Grid_layout.RowStyles(ApplicationState.CalibrationEditors(e).Grid_layout.RowCount - 1).Height = 25.0F * ApplicationState.ScaleY
            ' IIf evaluates both branches, so GetMenuItemText runs even when its text is then
            ' discarded for "".
            Dim minString As String = IIf(Not temp_MinFromTo, MenuTextHelper.GetMenuItemText("MsgBox", "MSG54", Nothing), "")
            Dim MaxString As String = IIf(Not temp_MaxFromTo, MenuTextHelper.GetMenuItemText("MsgBox", "MSG55", Nothing), "")
            ApplicationState.CalibrationEditors(e).ErrorLabel.BackColor = System.Drawing.Color.FromArgb(255, 100, 100)
            ' The " ; " separator is added only between a non-empty minimum and a non-empty
            ' maximum message, so a lone message has no separator.
            ApplicationState.CalibrationEditors(e).ErrorLabel.Text = minString & CStr(IIf(minString <> "" And MaxString <> "", " ; ", "")) & MaxString
        Else
            ApplicationState.CalibrationEditors(e).Grid_layout.RowStyles(ApplicationState.CalibrationEditors(e).Grid_layout.RowCount - 1).Height = 0
            ApplicationState.CalibrationEditors(e).ErrorLabel.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
            ApplicationState.CalibrationEditors(e).ErrorLabel.Text = ""
        End If
    End Sub

End Module

End Namespace
