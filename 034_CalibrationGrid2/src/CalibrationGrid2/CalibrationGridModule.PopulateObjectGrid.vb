' Fills a one-dimensional calibration editor grid for the object at ID_Tabella on editor
' FormIndex. It reads the selected object and, when it names one, the object whose breakpoints
' serve as its shared axis. Each axis point and each value is then read from the target through
' ReadValueFromBytes and scaled with ScaleRawValue; axis points go into grid row 0 and values into
' row 1. Raw values are kept in ContentArray's displayed and default arrays. Afterwards it sets
' toolbar visibility and layout sizes, and turns animation on or off depending on whether a
' reference channel variable is found.
Imports TalvaLor
Imports ECTDbClassLibrary
Imports VallaLin
Imports GallaNor
Imports GallaNor.OggettoDescrittoreClassFromDatabase
Imports ZalreTra
Imports Nevron.Chart
Imports Remotable32AgentInterface
Imports Remotable32AgentStartStop
Imports RemotableChartValueGetSetInterface
Imports RemotableChartValueGetSetStartStop
Imports RemoteDeviceManagementInterface
Imports RemoteDeviceManagementStartStop
Imports App.State
Imports App.Data
Imports App.Highlight


Namespace CalibrationGrid2
Partial Module CalibrationGridModule

    ''' <summary>
    ''' FormIndex selects both the editor and the calibration in ApplicationState, and ID_Tabella
    ''' indexes OGGETTI_ARRAY. Passing skip_graph as True leaves the memo matrix and toolbar state
    ''' untouched at the end, while every other step still runs.
    ''' </summary>
    Public Sub PopulateObjectGrid(ByVal FormIndex As Integer, ByVal ID_Tabella As Integer, Optional ByVal skip_graph As Boolean = False)

        Dim ClsVariabile As String
        Dim j As Integer           ' indici su var e valore
        Dim LinearVarValue As Double
        Dim k As Integer
        Dim ComparisonFlag As Boolean
        Dim dcy As Integer

        ' ProtonicReversal is True only when the application is on page 1, and it is set before
        ' any grid work starts.
        ApplicationState.CalibrationEditors(FormIndex).Grid_Filter.ProtonicReversal = ApplicationState.PageIndex = 1

        HideGridFilter(FormIndex)

        SetBp3dLabel(FormIndex, False, "", "")
        ' The header row height is 25 times ScaleY, so a ScaleY of 2 gives 50.
        ApplicationState.CalibrationEditors(FormIndex).LayOutVettore.RowStyles(0).Height = 25 * ApplicationState.ScaleY

        ApplicationState.CalibrationEditors(FormIndex).LayOutVettore.Refresh()

        Dim DescrBloccoSelezionato As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(FormIndex).OGGETTI_ARRAY(ID_Tabella)

        '###############################################################################################################################
        ' Check Refrence
        If ReadCalibrationObject(FormIndex, ID_Tabella) Then
            ' The shared axis object is read only when the selected object itself was read and its
            ' Bp1SharedAxes_Index is 0 or more.
            If DirectCast(DescrBloccoSelezionato, OggettoDescrittoreClass).Bp1SharedAxes_Index > -1 Then
                ReadCalibrationObject(FormIndex, DirectCast(DescrBloccoSelezionato, OggettoDescrittoreClass).Bp1SharedAxes_Index)
            End If
        End If
        '###############################################################################################################################

        Dim DescrBloccoRiferimento As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(FormIndex).OGGETTI_ARRAY(DirectCast(DescrBloccoSelezionato, OggettoDescrittoreClass).Bp1SharedAxes_Index)

        'BP1=Y
        Dim CurDescrBlocco As OggettoDescrittoreClassFromDatabase = DescrBloccoSelezionato

        ' The breakpoint count comes from the selected object, and the number format from its row
        ' 2 descriptor, which is the same descriptor the values loop scales with.
        UpdateBpsCount(FormIndex, 1, DirectCast(CurDescrBlocco, OggettoDescrittoreClass).Bp1Count, DirectCast(CurDescrBlocco.riga(2), RigaClass).Format)
        ResetFilterHeaderHeight(FormIndex)

        ' Column 0 holds the labels. Row 0 shows the axis variable from row descriptor 3 and row 1
        ' the value variable from row descriptor 2, each trimmed and padded with one space on both
        ' sides.
        ApplicationState.CalibrationEditors(FormIndex).Grid_Filter.SetFilteredCellBackColor(0, 0, LandaVik.LorneNex.COLORE_VALORI)
        ClsVariabile = " " & Trim(DirectCast(CurDescrBlocco.riga(3), RigaClass).VarName) & " "
        ApplicationState.CalibrationEditors(FormIndex).Grid_Filter.SetCelltext(0, 0, ClsVariabile, "")
        ApplicationState.CalibrationEditors(FormIndex).Grid_Filter.SetFilteredCellBackColor(1, 0, LandaVik.LorneNex.COLORE_VALORI)
        ClsVariabile = " " & Trim(DirectCast(CurDescrBlocco.riga(2), RigaClass).VarName) & " "
        ApplicationState.CalibrationEditors(FormIndex).Grid_Filter.SetCelltext(1, 0, ClsVariabile, "")

        ' The displayed arrays are sized from the selected object's Bp1Count, while the axis loop
        ' below runs over the reference object's Bp1Count and writes into these same columns.
        StartupModule.ContentArray.Dimensioni_vettore_visualizzato(1, DirectCast(CurDescrBlocco, OggettoDescrittoreClass).Bp1Count, ApplicationState.Calibrations(FormIndex).GridTotRows, ApplicationState.Calibrations(FormIndex).GridTotCols)

        ResetCellValues(FormIndex)

        ColorGridHeaders(FormIndex, ID_Tabella)

        ApplicationState.CalibrationEditors(FormIndex).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(FormIndex).ToolStripVettore.Items("BUTTON04"), False)

        HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(FormIndex).ToolStripVettore.Items("BUTTON04"))

        ApplicationState.Calibrations(FormIndex).BPModificabileNelVettoreCorrente = False

        ' Leggo dal PLC dal Target i valori
        k = 0

        Dim IndirizzoSupAssoluto As UInt64

        ' Axis points come from the reference object, using its own start byte, element size, sign
        ' and row 3 descriptor. They land in grid row 0, and the last argument, 3, matches that
        ' descriptor, as 2 does in the values loop.
        For j = 0 To CType(DescrBloccoRiferimento, OggettoDescrittoreClass).Bp1Count - 1

            If Not ReadValueFromBytes(FormIndex, DescrBloccoRiferimento, CType(DescrBloccoRiferimento, OggettoDescrittoreClass).byte_inizio.QByte + j * CType(DescrBloccoRiferimento, OggettoDescrittoreClass).BytesSingolaVar, ApplicationState.Calibrations(FormIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(FormIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), IndirizzoSupAssoluto, True) Then
            End If

            LinearVarValue = ScaleRawValue(IndirizzoSupAssoluto, DescrBloccoRiferimento.riga(3), CType(DescrBloccoRiferimento, OggettoDescrittoreClass).BytesSingolaVar, CType(DescrBloccoRiferimento, OggettoDescrittoreClass).Signed)

            ' Displayed and default get the same raw value, so a freshly loaded axis compares as
            ' unmodified. A raw value above Int32.MaxValue keeps its low 32-bit pattern.
            StartupModule.ContentArray.Vettore_visualizzato(FormIndex, 0, j + 1) = RawToInt32(IndirizzoSupAssoluto)
            StartupModule.ContentArray.Vettore_default(FormIndex, 0, j + 1) = RawToInt32(IndirizzoSupAssoluto)

            WriteCellValue(FormIndex, 0, j + 1, LinearVarValue, ID_Tabella, 3)

        Next
        k = 0
        'bit su Y
        For j = 0 To CType(CurDescrBlocco, OggettoDescrittoreClass).Bp1Count - 1
            Try
                ' k stays 0, so values are read one every BytesSingolaVar bytes, as the axis above:
                ' a start of 200 with 2-byte values reads point 4 at byte 206. A failed read is
                ' shown as 0.
                If Not ReadValueFromBytes(FormIndex, CurDescrBlocco, CType(CurDescrBlocco, OggettoDescrittoreClass).byte_inizio.QByte + j * CType(CurDescrBlocco, OggettoDescrittoreClass).BytesSingolaVar + k, ApplicationState.Calibrations(FormIndex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(FormIndex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), IndirizzoSupAssoluto, True) Then IndirizzoSupAssoluto = 0
            Catch ex As Exception
                ' An exception from the read is logged by message only, and that point continues
                ' as 0, so the loop goes on to the next point.
                CommonModuleAC.SuperDebugPrint(ex.Message)
                IndirizzoSupAssoluto = 0
            End Try

            'contiene il dato significativo che poi verrà salvato
            LinearVarValue = ScaleRawValue(IndirizzoSupAssoluto, CurDescrBlocco.riga(2), CType(CurDescrBlocco, OggettoDescrittoreClass).BytesSingolaVar, CType(CurDescrBlocco, OggettoDescrittoreClass).Signed)

            ' Row 1 keeps the raw value, while the cell shows the scaled value.
            StartupModule.ContentArray.Vettore_visualizzato(FormIndex, 1, j + 1) = RawToInt32(IndirizzoSupAssoluto)

            StartupModule.ContentArray.Vettore_default(FormIndex, 1, j + 1) = RawToInt32(IndirizzoSupAssoluto)

            WriteCellValue(FormIndex, 1, j + 1, LinearVarValue, ID_Tabella, 2)

        Next

        'colorazione griglia sotto

        For dcy = 1 To CType(CurDescrBlocco, OggettoDescrittoreClass).Bp1Count
            ' Columns 1 to Bp1Count are coloured: row 0 takes the header colour and row 1 the
            ' value colour. Column 0 of both rows already took the value colour above.
            ApplicationState.CalibrationEditors(FormIndex).Grid_Filter.SetFilteredCellBackColor(0, dcy, LandaVik.LorneNex.COLORE_INTESTAZIONI)
        Next
        For dcy = 1 To CType(CurDescrBlocco, OggettoDescrittoreClass).Bp1Count
            ApplicationState.CalibrationEditors(FormIndex).Grid_Filter.SetFilteredCellBackColor(1, dcy, LandaVik.LorneNex.COLORE_VALORI)
        Next
        ' Marks the selected object as already read. Clearing CurDescrBlocco only drops the local
        ' variable, and the object stays in OGGETTI_ARRAY.
        CType(CurDescrBlocco, OggettoDescrittoreClass).GiaLetto = True

        CurDescrBlocco = Nothing

        SetBpsInEditPhase(FormIndex, False)

        ' The array calibration view is switched on only when the vector flag is not set.
        If Not IsVectorFlagSet(FormIndex) Then SetArrayCalibrationView(FormIndex, True)

        UpdateChartLayout(FormIndex, ID_Tabella)
        UpdateObjectLabel(FormIndex, ID_Tabella)

        ' The shared-axis label reads "axis variable=reference object name". The name is indexed
        ' with LanguageIndex + 1, so language 0 reads entry 1.
        ApplicationState.CalibrationEditors(FormIndex).InfoAssiCondivisi.Text = Trim(CType(DescrBloccoSelezionato.riga(3), RigaClass).VarName) & "=" & CType(DescrBloccoRiferimento, OggettoDescrittoreClass).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)

        ' Scrolls to the first breakpoint and refreshes breakpoint visibility. The modified-object
        ' memo then returns to 0, so no object is recorded as modified for the newly loaded grid.
        ApplicationState.CalibrationEditors(FormIndex).Grid_Filter.SetFirstDisplayedBp1(1)
        CalibrationGrid.GridCalibration.RefreshBreakpointVisibility(FormIndex, ID_Tabella, True, False)
        ApplicationState.Calibrations(FormIndex).MEMO_indice_oggetto_modificato = 0

        UpdateToolbarButtons(FormIndex, ID_Tabella)
        ApplicationState.CalibrationEditors(FormIndex).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(FormIndex).ToolStripVettore.Items("BUTTON11"), True)

        ApplicationState.CalibrationEditors(FormIndex).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(FormIndex).ToolStripVettore.Items("BUTTON12"), False)


        ApplicationState.CalibrationEditors(FormIndex).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(FormIndex).ToolStripVettore.Items("BUTTON13"), False)
        ApplicationState.CalibrationEditors(FormIndex).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(FormIndex).ToolStripVettore.Items("BUTTON14"), False)
        ApplicationState.CalibrationEditors(FormIndex).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(FormIndex).ToolStripVettore.Items("BUTTON21"), False)
        ' BUTTON03 is shown only for calibrations that are not read-only, and it starts disabled
        ' in every case.
        ApplicationState.CalibrationEditors(FormIndex).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(FormIndex).ToolStripVettore.Items("BUTTON03"), Not ApplicationState.Calibrations(FormIndex).BasicCalibrationInfo.ReadOnlyFlag)
        ApplicationState.CalibrationEditors(FormIndex).SetToolbarItemEnable(ApplicationState.CalibrationEditors(FormIndex).ToolStripVettore.Items("BUTTON03"), False)

        ' Zero height for row 0 and zero width for column 0 collapse those parts of Grid_layout.
        ApplicationState.CalibrationEditors(FormIndex).Grid_layout.RowStyles(0).Height = 0
        ApplicationState.CalibrationEditors(FormIndex).Grid_layout.ColumnStyles(0).Width = 0

        ApplicationState.CalibrationEditors(FormIndex).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(FormIndex).ToolStripVettore.Items("BUTTON26"), False)
        ApplicationState.CalibrationEditors(FormIndex).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(FormIndex).ToolStripVettore.Items("BUTTON40"), False)

        ' vale vero se variabile di riferimento calibrazione analogica esistente
        Dim NomeVarCalibrazioneAnalogicaReferenceInCanaleCorrente As String = CType(DescrBloccoRiferimento.riga(3), RigaClass).ReferenceChannelStatTabOFactoryName

        ' The name starts as the reference object's row 3 channel name and is replaced by what
        ' ResolveReferenceChannelName returns for the selected object's row 3.
        NomeVarCalibrazioneAnalogicaReferenceInCanaleCorrente = ResolveReferenceChannelName(DescrBloccoSelezionato, 3, NomeVarCalibrazioneAnalogicaReferenceInCanaleCorrente)

        ' And binds tighter than Or, so the test reads: an adc table, or a Calibration table with
        ' a valid name on channel 2. Neither Or nor And short-circuits, so StoElfNameValidoRigido
        ' is evaluated even for adc tables.
        If ApplicationState.Calibrations(FormIndex).BasicCalibrationInfo.TabelType = EnTabelType.adc _
                Or ApplicationState.Calibrations(FormIndex).BasicCalibrationInfo.TabelType = EnTabelType.Calibration And ApplicationState.Calibrations(FormIndex).ECTCommObj.StoElfNameValidoRigido(ApplicationState.Calibrations(FormIndex).CanaliAnimazioni(EN_canale.Canale_2_UIB2).DbMisBasePuro_get(), NomeVarCalibrazioneAnalogicaReferenceInCanaleCorrente) Then
            ' The selected object's row 3 is set to the reference object's row 3 descriptor, so
            ' later uses of row 3 on the selected object see the axis descriptor.
            DescrBloccoSelezionato.riga(3) = DescrBloccoRiferimento.riga(3)

            ApplicationState.Calibrations(FormIndex).extern_animation_referenceOK = True ' variabile di riferimento calibrazione analogica esistente

            ' Both branches run the same refresh steps and differ only in the reference flag and
            ' the animation flags.
            UpdateTableRowHeight(FormIndex)

            SetAnimationActive(FormIndex, True)

            SetAnimationAvailable(FormIndex, True)

            BpGridLayout.CalibrationCommands.RefreshButtonVisibility(FormIndex)
        Else
            ApplicationState.Calibrations(FormIndex).extern_animation_referenceOK = False ' variabile di riferimento calibrazione analogica non esistente

            UpdateTableRowHeight(FormIndex)

            SetAnimationActive(FormIndex, False)

            SetAnimationAvailable(FormIndex, False)

            BpGridLayout.CalibrationCommands.RefreshButtonVisibility(FormIndex)
        End If


        ' Clears the last found breakpoints and reinitializes the variable sources of all three
        ' animation channels.
        ApplicationState.Calibrations(FormIndex).LastBp2_trovato = 0
        ApplicationState.Calibrations(FormIndex).LastBp1_trovato = 0

        ApplicationState.Calibrations(FormIndex).CanaliAnimazioni(EN_canale.Canale_1_UIB1).VarAddressAndSize.VarSource.Initialize()

        ApplicationState.Calibrations(FormIndex).CanaliAnimazioni(EN_canale.Canale_2_UIB2).VarAddressAndSize.VarSource.Initialize()
        ApplicationState.Calibrations(FormIndex).CanaliAnimazioni(EN_canale.Canale_3_UIB3).VarAddressAndSize.VarSource.Initialize()

        ' The chart layout is updated a second time, now after the animation state and channel
        ' sources have been set.
        UpdateChartLayout(FormIndex, ID_Tabella)
        ' ComparisonFlag is never assigned in this method, so it is passed with its default of
        ' False.
        ColorizeComparison(FormIndex, True, ComparisonFlag, False)

        ApplicationState.Calibrations(FormIndex).LastDatoX_Grid(1) = ""
        ApplicationState.Calibrations(FormIndex).LastDatoX_Grid(2) = ""

        ' Cell 0,0 of the colour array takes the value colour, matching the label cells coloured
        ' above.
        StartupModule.ContentArray.Vettore_colori(FormIndex, 0, 0) = LandaVik.LorneNex.COLORE_VALORI

        ' With skip_graph True these two steps are skipped, and the error display below is updated
        ' in either case.
        If Not skip_graph Then
            ResetMemoMatrix(FormIndex)
            UpdateToolbarState(FormIndex, ID_Tabella)
        End If

        UpdateErrorDisplay(FormIndex, ID_Tabella, False)

    End Sub

End Module
End Namespace
