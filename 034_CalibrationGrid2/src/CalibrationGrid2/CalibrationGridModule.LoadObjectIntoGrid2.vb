' Loads one calibration object of the open calibration into a two-row breakpoint grid and sets the
' editor around it to match. The object's bytes are read from the calibration byte array. The
' first half goes to grid row 0 and is scaled with descriptor row 3. The second half goes to row 1
' and is scaled with descriptor row 2. Raw bytes are kept in both the displayed and the default
' vector, and scaled values go into the grid cells. The editor's panels, toolbars, animation
' channels and comparison colouring are then reset, and animation is enabled only when the
' reference check passes.
Imports GallaNor
Imports App.Data
Imports App.Highlight
Imports App.State
Imports BpGridLayout
Imports CalibrationGrid

Namespace CalibrationGrid2
Partial Module CalibrationGridModule

    ''' <summary>
    ''' Needs a calibration and its editor at IndiceMDIform and an object at IndiceTabella.
    ''' SaltaCaricaDizionario only decides whether the memo matrix and toolbar state are reset at
    ''' the end.
    ''' </summary>
    Public Sub LoadObjectIntoGrid2(ByVal IndiceMDIform As Integer, ByVal IndiceTabella As Integer, Optional ByVal SaltaCaricaDizionario As Boolean = False)
        ' Reversal is on only when the application is on page index 1, and off for every other
        ' page.
        ApplicationState.CalibrationEditors(IndiceMDIform).Grid_Filter.ProtonicReversal = (ApplicationState.PageIndex = 1)
        HideGridFilter(IndiceMDIform)
        SetBp3dLabel(IndiceMDIform, False, "", "")
        ' Multiplying by ScaleY still gives zero, so row 0 of the vector layout is always
        ' collapsed here.
        ApplicationState.CalibrationEditors(IndiceMDIform).LayOutVettore.RowStyles(0).Height = 0 * ApplicationState.ScaleY
        ApplicationState.CalibrationEditors(IndiceMDIform).LayOutVettore.Refresh()
        ' Reads the object before anything below uses OGGETTI_ARRAY(IndiceTabella) and its rows.
        ReadCalibrationObject(IndiceMDIform, IndiceTabella)
        ClearAnimationChannels(IndiceMDIform)
        Dim NomeIndirizzoVariabileX As String
        Dim NomeIndirizzoVariabileY As String
        Dim ValoreHEXX As Byte
        Dim DoubleValoreEuX As Double
        Dim ValoreHEXY As Byte
        Dim DoubleValoreEuY As Double
        Dim I As Integer
        Dim NumeroBP1 As Integer
        Dim Differenze As Boolean

        Dim Oggetto As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(IndiceMDIform).OGGETTI_ARRAY(IndiceTabella)
        With Oggetto

            ' Axis 1 is sized to Bp1Count, and the number format is taken from descriptor row 2.
            UpdateBpsCount(IndiceMDIform, 1, CType(Oggetto, OggettoDescrittoreClass).Bp1Count, CType(.riga(2), RigaClass).Format)

            'QUESTO è IL CARICAMENTO DEL DIZIONARIO

            ResetFilterHeaderHeight(IndiceMDIform)
            ' Column 0 of both rows is a header cell that holds the padded variable name, so
            ' breakpoint data starts at column 1.
            ApplicationState.CalibrationEditors(IndiceMDIform).Grid_Filter.SetFilteredCellBackColor(0, 0, LandaVik.LorneNex.COLORE_VALORI)
            NomeIndirizzoVariabileY = " " & Trim(CType(.riga(3), RigaClass).VarName) & " "
            ApplicationState.CalibrationEditors(IndiceMDIform).Grid_Filter.SetCelltext(0, 0, NomeIndirizzoVariabileY, "")

            ApplicationState.CalibrationEditors(IndiceMDIform).Grid_Filter.SetFilteredCellBackColor(1, 0, LandaVik.LorneNex.COLORE_VALORI)
            NomeIndirizzoVariabileX = " " & Trim(CType(.riga(2), RigaClass).VarName) & " "
            ApplicationState.CalibrationEditors(IndiceMDIform).Grid_Filter.SetCelltext(1, 0, NomeIndirizzoVariabileX, "")

            ' Sizes the shared content arrays for Bp1Count breakpoints on axis 1 before the loops
            ' below write into them.
            StartupModule.ContentArray.Dimensioni_vettore_visualizzato(1, CType(Oggetto, OggettoDescrittoreClass).Bp1Count, ApplicationState.Calibrations(IndiceMDIform).GridTotRows, ApplicationState.Calibrations(IndiceMDIform).GridTotCols)

            ResetCellValues(IndiceMDIform)

            ColorGridHeaders(IndiceMDIform, IndiceTabella)

            ' The save-style BUTTON04 is shown only when the calibration is not read-only.
            ApplicationState.CalibrationEditors(IndiceMDIform).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(IndiceMDIform).ToolStripVettore.Items("BUTTON04"), Not ApplicationState.Calibrations(IndiceMDIform).BasicCalibrationInfo.ReadOnlyFlag)
            HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(IndiceMDIform).ToolStripVettore.Items("BUTTON04"))
            ApplicationState.Calibrations(IndiceMDIform).BPModificabileNelVettoreCorrente = True
            SetBp3dLabel(IndiceMDIform, False, "", "")
            ApplicationState.CalibrationEditors(IndiceMDIform).LayOutVettore.RowStyles(0).Height = 0 * ApplicationState.ScaleY
            ApplicationState.CalibrationEditors(IndiceMDIform).LayOutVettore.Refresh()
            ' GPaneltop is held in twips and converted to pixels for this editor.
            ApplicationState.CalibrationEditors(IndiceMDIform).Grid_Filter.Top = IxneLor.FormAndControlModule.TwipsToPixelsY(ApplicationState.CalibrationEditors(IndiceMDIform), ApplicationState.Calibrations(IndiceMDIform).GPaneltop)

            'SCARICO NELLA GRIGLIA VISUALIZZATA E IN QUELLA DI DEFAULT= DATO ORIGINALE
            For I = 0 To CType(Oggetto, OggettoDescrittoreClass).Bp1Count - 1
                ' The object occupies 2 × Bp1Count consecutive bytes from byte_inizio.QByte, and
                ' the first Bp1Count of them feed row 0. With QByte = 100 and Bp1Count = 4, row 0
                ' reads indices 100 to 103.
                Try
                    'PRENDO IL COSTANTE SE VARIABILE
                    ValoreHEXX = ApplicationState.Calibrations(IndiceMDIform).Calibration_0based_Array(CType(Oggetto, OggettoDescrittoreClass).byte_inizio.QByte + I)
                Catch ez As Exception
                    ' A failed read, such as an index past the array end, is only logged, and the
                    ' cell falls back to a raw value of 0 so the loop still fills every column.
                    GallaNor.CommonModuleAC.SuperDebugPrint(ez.Message)
                    ValoreHEXX = 0
                End Try
                ' Row 0 is scaled with descriptor row 3, the same row whose name heads grid row 0.
                DoubleValoreEuX = ScaleRawValue(ValoreHEXX, .riga(3), CType(Oggetto, OggettoDescrittoreClass).BytesSingolaVar, CType(Oggetto, OggettoDescrittoreClass).Signed)


                ' Grid column I + 1 is used because column 0 is the header.
                StartupModule.ContentArray.Vettore_visualizzato(IndiceMDIform, 0, I + 1) = ValoreHEXX
                ' Writing the same byte to the default vector keeps a copy of the loaded data for
                ' later comparison with edits.
                StartupModule.ContentArray.Vettore_default(IndiceMDIform, 0, I + 1) = ValoreHEXX

                ' The final argument 3 names the descriptor row used for this grid row.
                WriteCellValue(IndiceMDIform, 0, I + 1, DoubleValoreEuX, IndiceTabella, 3)
            Next

            NumeroBP1 = CType(Oggetto, OggettoDescrittoreClass).Bp1Count

            For I = 0 To CType(Oggetto, OggettoDescrittoreClass).Bp1Count - 1
                ' Row 1 reads the second block, offset by NumeroBP1. In the example above it reads
                ' indices 104 to 107.
                Try
                    'PRENDO IL COSTANTE SE VARIABILE
                    ValoreHEXY = ApplicationState.Calibrations(IndiceMDIform).Calibration_0based_Array(CType(Oggetto, OggettoDescrittoreClass).byte_inizio.QByte + I + NumeroBP1)
                Catch ez As Exception
                    GallaNor.CommonModuleAC.SuperDebugPrint(ez.Message)
                    ValoreHEXY = 0
                End Try
                ' Row 1 is scaled with descriptor row 2, matching its header name.
                DoubleValoreEuY = ScaleRawValue(ValoreHEXY, .riga(2), CType(Oggetto, OggettoDescrittoreClass).BytesSingolaVar, CType(Oggetto, OggettoDescrittoreClass).Signed)


                StartupModule.ContentArray.Vettore_visualizzato(IndiceMDIform, 1, I + 1) = ValoreHEXY
                StartupModule.ContentArray.Vettore_default(IndiceMDIform, 1, I + 1) = ValoreHEXY
                WriteCellValue(IndiceMDIform, 1, I + 1, DoubleValoreEuY, IndiceTabella, 2)
            Next

            '=== entrambe le tabelle
            For I = 1 To CType(Oggetto, OggettoDescrittoreClass).Bp1Count

                ' Breakpoints run from column 1 to Bp1Count. Row 0 cells get the header colour and
                ' row 1 cells get the value colour.
                ApplicationState.CalibrationEditors(IndiceMDIform).Grid_Filter.SetFilteredCellBackColor(0, I, LandaVik.LorneNex.COLORE_INTESTAZIONI)
            Next
            For I = 1 To CType(Oggetto, OggettoDescrittoreClass).Bp1Count

                ApplicationState.CalibrationEditors(IndiceMDIform).Grid_Filter.SetFilteredCellBackColor(1, I, LandaVik.LorneNex.COLORE_VALORI)
            Next

            ' Marks the object as already read once both rows are filled.
            CType(Oggetto, OggettoDescrittoreClass).GiaLetto = True

        End With

        'GESTIONE GRAFICI

        SetBpsInEditPhase(IndiceMDIform, False)


        'END GESTIONE GRAFICI

        If Not IsVectorFlagSet(IndiceMDIform) Then

            ' The array view is switched on only when the vector flag is not already set.
            SetArrayCalibrationView(IndiceMDIform, True)

        End If

        'AGGIORNO VALORI COMPLETAMENTE OGGETTO gGrids

        UpdateChartLayout(IndiceMDIform, IndiceTabella)

        ' For both splitters, only the grid panel stays visible and the second panel is collapsed.
        ApplicationState.CalibrationEditors(IndiceMDIform).SplitGridE3d.Panel1Collapsed = False
        ApplicationState.CalibrationEditors(IndiceMDIform).SplitGridE3d.Panel2Collapsed = True
        ApplicationState.CalibrationEditors(IndiceMDIform).SplitGridE2D.Panel1Collapsed = False
        ApplicationState.CalibrationEditors(IndiceMDIform).SplitGridE2D.Panel2Collapsed = True

        UpdateObjectLabel(IndiceMDIform, IndiceTabella)

        ApplicationState.CalibrationEditors(IndiceMDIform).InfoAssiCondivisi.Text = ""

        ' Scrolls the grid back to the first breakpoint column for the newly loaded object.
        ApplicationState.CalibrationEditors(IndiceMDIform).Grid_Filter.SetFirstDisplayedBp1(1)

        GridCalibration.RefreshBreakpointVisibility(IndiceMDIform, IndiceTabella, True, False)

        ' Clears the modified-object memo, since the grid now holds freshly loaded data.
        ApplicationState.Calibrations(IndiceMDIform).MEMO_indice_oggetto_modificato = 0

        UpdateToolbarButtons(IndiceMDIform, IndiceTabella)

        ' Buttons 11 to 14, 21, 26 and 40 are hidden for this two-row view.
        ApplicationState.CalibrationEditors(IndiceMDIform).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(IndiceMDIform).ToolStripVettore.Items("BUTTON11"), False)
        ApplicationState.CalibrationEditors(IndiceMDIform).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(IndiceMDIform).ToolStripVettore.Items("BUTTON12"), False)
        ApplicationState.CalibrationEditors(IndiceMDIform).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(IndiceMDIform).ToolStripVettore.Items("BUTTON13"), False)
        ApplicationState.CalibrationEditors(IndiceMDIform).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(IndiceMDIform).ToolStripVettore.Items("BUTTON14"), False)

        ApplicationState.CalibrationEditors(IndiceMDIform).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(IndiceMDIform).ToolStripVettore.Items("BUTTON21"), False)

        ' BUTTON03 is shown when the calibration is writable, but it starts disabled.
        ApplicationState.CalibrationEditors(IndiceMDIform).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(IndiceMDIform).ToolStripVettore.Items("BUTTON03"), Not ApplicationState.Calibrations(IndiceMDIform).BasicCalibrationInfo.ReadOnlyFlag)
        ApplicationState.CalibrationEditors(IndiceMDIform).SetToolbarItemEnable(ApplicationState.CalibrationEditors(IndiceMDIform).ToolStripVettore.Items("BUTTON03"), False)

        ' Zero-sized row 0 and column 0 hide the outer header strip of the grid layout.
        ApplicationState.CalibrationEditors(IndiceMDIform).Grid_layout.RowStyles(0).Height = 0.0
        ApplicationState.CalibrationEditors(IndiceMDIform).Grid_layout.ColumnStyles(0).Width = 0.0

        ApplicationState.CalibrationEditors(IndiceMDIform).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(IndiceMDIform).ToolStripVettore.Items("BUTTON26"), False)

        ApplicationState.CalibrationEditors(IndiceMDIform).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(IndiceMDIform).ToolStripVettore.Items("BUTTON40"), False)

        'va a buon fine il cambiamento di tabella solo se esistono i reference

        Dim ReferenceChannelStatTabOFactoryName As String
        ' The reference name comes from descriptor row 3, the same row that feeds grid row 0.
        ReferenceChannelStatTabOFactoryName = CType(ApplicationState.Calibrations(IndiceMDIform).OGGETTI_ARRAY(IndiceTabella).riga(3), RigaClass).ReferenceChannelStatTabOFactoryName

        ' In VB, And binds tighter than Or, so this reads as TabelType = 0 Or (TabelType = 1 And
        ' check). Or and And do not short-circuit, so the channel-name check runs even when
        ' TabelType is 0. Any other TabelType goes to the Else branch.
        If ApplicationState.Calibrations(IndiceMDIform).BasicCalibrationInfo.TabelType = 0 Or ApplicationState.Calibrations(IndiceMDIform).BasicCalibrationInfo.TabelType = 1 And ApplicationState.Calibrations(IndiceMDIform).ECTCommObj.StoElfNameValidoRigido(ApplicationState.Calibrations(IndiceMDIform).CanaliAnimazioni(1).DbMisBasePuro_get(), ReferenceChannelStatTabOFactoryName) Then

            ApplicationState.Calibrations(IndiceMDIform).extern_animation_referenceOK = True 'il server è raggiungibile per leggere l'animazione : sicuramente potrà essere usata se il tasto concesso dallo SW è premuto

            ' Both branches run the same four steps, differing only in the flag passed. Row height
            ' is updated after the reference flag so that it sees the new value.
            UpdateTableRowHeight(IndiceMDIform)
            SetAnimationActive(IndiceMDIform, True)

            SetAnimationAvailable(IndiceMDIform, True)
            CalibrationCommands.RefreshButtonVisibility(IndiceMDIform)

        Else
            ApplicationState.Calibrations(IndiceMDIform).extern_animation_referenceOK = False
            UpdateTableRowHeight(IndiceMDIform)
            SetAnimationActive(IndiceMDIform, False)
            SetAnimationAvailable(IndiceMDIform, False)
            CalibrationCommands.RefreshButtonVisibility(IndiceMDIform)
        End If


        ' Clears the last-found breakpoint positions left over from the previous object.
        ApplicationState.Calibrations(IndiceMDIform).LastBp2_trovato = CDbl(0)
        ApplicationState.Calibrations(IndiceMDIform).LastBp1_trovato = CDbl(0)

        ' Re-initialises the variable source of animation channels 0, 1 and 2.
        ApplicationState.Calibrations(IndiceMDIform).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize()
        ApplicationState.Calibrations(IndiceMDIform).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
        ApplicationState.Calibrations(IndiceMDIform).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

        ' Layout is recalculated a second time, after the animation state set above.
        UpdateChartLayout(IndiceMDIform, IndiceTabella)
        ' Differenze is passed as False, since nothing above assigns it.
        ColorizeComparison(IndiceMDIform, True, Differenze, False)

        ' Clears the remembered X data for grid entries 1 and 2.
        ApplicationState.Calibrations(IndiceMDIform).LastDatoX_Grid(1) = ""
        ApplicationState.Calibrations(IndiceMDIform).LastDatoX_Grid(2) = ""



        ' The top-left colour entry is set to the value colour, matching the header cell coloured
        ' at the start.
        StartupModule.ContentArray.Vettore_colori(IndiceMDIform, 0, 0) = LandaVik.LorneNex.COLORE_VALORI

        ' When the caller skips this step, the memo matrix and toolbar state carry over unchanged.
        If SaltaCaricaDizionario = False Then

            ResetMemoMatrix(IndiceMDIform)

            UpdateToolbarState(IndiceMDIform, IndiceTabella)

        End If

        ' Refreshes the error display last, once the grid, toolbars and animation state are all in
        ' place.
        UpdateErrorDisplay(IndiceMDIform, IndiceTabella, False)

    End Sub

End Module
End Namespace
