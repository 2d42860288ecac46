' Loads a two-dimensional calibration table into editor e's grid. It reads the table object m and
' up to two shared-axis objects, then fills the column header row from one axis, the row header
' column from the other, and the body cells row by row. Raw values go into ContentArray's
' displayed and default vectors, and scaled values go into the grid. It then sets colours, the
' corner caption, the shared-axes label and toolbar visibility, and turns animation on or off by
' checking the reference channel names of both axes. If any byte read fails, the Sub returns at
' once and none of the later steps run.
Imports App.State
Imports App.Data

Namespace CalibrationGrid2
    Partial Module CalibrationGridModule

        ''' <summary>
        ''' e indexes both ApplicationState.Calibrations and CalibrationEditors, and m indexes the
        ''' calibration's OGGETTI_ARRAY. When o is True, the closing ResetMemoMatrix and
        ''' UpdateToolbarState calls are skipped.
        ''' </summary>
        Public Sub LoadCalibrationTable2(ByVal e As Integer, ByVal m As Integer, Optional ByVal o As Boolean = False)
            Dim n As String, l As Integer, j As Integer
            Dim dato As ULong
            ' Never changed in this Sub; it is passed to every ReadValueFromBytes call below.
            Dim leggiDaDevice = True
            'Sub da chiamare per far apparire la pagina quando si carica una tabella in un Canale CI(chiamata da routine che carica i canali) 

            ApplicationState.CalibrationEditors(e).Grid_Filter.ProtonicReversal = (ApplicationState.MaxIterations = 1)
            ' ProtonicReversal was just set from MaxIterations = 1, and it later decides the order
            ' of the two axis names in the corner caption.
            HideGridFilter(e)
            SetBp3dLabel(e, False, "", "")


            ' The vector layout's first row is fixed at 25 units, scaled by ScaleY so it follows
            ' the display scale.
            ApplicationState.CalibrationEditors(e).LayOutVettore.RowStyles(0).Height = 25 * ApplicationState.ScaleY
            ApplicationState.CalibrationEditors(e).LayOutVettore.Refresh()

            Dim ArrayBp1 As GallaNor.OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(e).OGGETTI_ARRAY(m)
            ' Each read depends on the one before: the column-axis object is read only if the
            ' table read succeeds, and the row-axis object only if both earlier reads succeed. The
            ' results of these reads are not checked again afterwards.
            If ReadCalibrationObject(e, m) Then
                ' An index of -1 means there is no shared axis, so no read is attempted for it.
                If CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).Bp1SharedAxes_Index > -1 Then
                    If ReadCalibrationObject(e, CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).Bp1SharedAxes_Index) Then

                        If CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).Bp2SharedAxes_Index > -1 Then
                            ReadCalibrationObject(e, CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).Bp2SharedAxes_Index)
                        End If
                    End If
                End If
            End If

            ' COL AXIS
            Dim ArrayBp2 As GallaNor.OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(e).OGGETTI_ARRAY(CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).Bp1SharedAxes_Index)

            ' ROW AXIS 
            Dim ArrayBp3 As GallaNor.OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(e).OGGETTI_ARRAY(CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).Bp2SharedAxes_Index)

            Dim texty As Boolean
            Dim valoreRowAxis, valoreColAxis As Double

            ' Inside this block, .riga refers to the table object ArrayBp1.
            With ArrayBp1

                ' Bp2Count (rows) is passed before Bp1Count (columns), together with the display
                ' format from the table's row 2.
                UpdateBpsCount(e, CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).Bp2Count, CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).Bp1Count, CType(.riga(2), GallaNor.RigaClass).Format)

                ResetFilterHeaderHeight(e)
                ' Sizes the displayed vector to Bp2Count by Bp1Count, alongside the grid's total
                ' row and column counts.
                StartupModule.ContentArray.Dimensioni_vettore_visualizzato(CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).Bp2Count, CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).Bp1Count, ApplicationState.Calibrations(e).GridTotRows, ApplicationState.Calibrations(e).GridTotCols)
                ResetCellValues(e)

                ColorGridHeaders(e, m)


                ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"), False)
                App.Highlight.HighlightHelper.ClearHighlight(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON04"))

                ApplicationState.Calibrations(e).BPModificabileNelVettoreCorrente = False

                l = 0

                ' Column axis: there are Bp1Count entries, each BytesSingolaVar bytes apart from
                ' byte_inizio, and they go into row 0, columns 1 to count. Column 0 is left for
                ' the corner. For example, with 4-byte entries, j = 2 reads byte_inizio + 8 into
                ' column 3.
                For j = 0 To CType(ArrayBp2, GallaNor.OggettoDescrittoreClass).Bp1Count - 1
                    Dim datoCol As ULong

                    ' A failed read ends the whole load here, so the grid is left only partly
                    ' filled.
                    If Not ReadValueFromBytes(e, ArrayBp2, CType(ArrayBp2, GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + j * CType(ArrayBp2, GallaNor.OggettoDescrittoreClass).BytesSingolaVar, ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), datoCol, leggiDaDevice) Then
                        Exit Sub
                    End If

                    ' The raw value is scaled with the axis object's row 3. The raw value is also
                    ' stored with CInt, which throws if it exceeds Integer.MaxValue.
                    valoreColAxis = ScaleRawValue(datoCol, ArrayBp2.riga(3), CType(ArrayBp2, GallaNor.OggettoDescrittoreClass).BytesSingolaVar, CType(ArrayBp2, GallaNor.OggettoDescrittoreClass).Signed)
                    StartupModule.ContentArray.Vettore_visualizzato(e, 0, j + 1) = CInt(datoCol)
                    StartupModule.ContentArray.Vettore_default(e, 0, j + 1) = CInt(datoCol)
                    ' The final argument is 3 for the column axis, 4 for the row axis and 2 for
                    ' body cells.
                    WriteCellValue(e, 0, j + 1, valoreColAxis, m, 3)
                Next

                l = 0

                ' Row axis: the loop length comes from ArrayBp3's own Bp1Count, and values go into
                ' column 0, rows 1 to count.
                For j = 0 To CType(ArrayBp3, GallaNor.OggettoDescrittoreClass).Bp1Count - 1
                    Dim datoRow As ULong

                    If Not ReadValueFromBytes(e, ArrayBp3, CType(ArrayBp3, GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + j * CType(ArrayBp3, GallaNor.OggettoDescrittoreClass).BytesSingolaVar, ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), datoRow, leggiDaDevice) Then
                        Exit Sub
                    End If
                    valoreRowAxis = ScaleRawValue(datoRow, ArrayBp3.riga(3), CType(ArrayBp3, GallaNor.OggettoDescrittoreClass).BytesSingolaVar, CType(ArrayBp3, GallaNor.OggettoDescrittoreClass).Signed)
                    StartupModule.ContentArray.Vettore_visualizzato(e, j + 1, 0) = CInt(datoRow)
                    StartupModule.ContentArray.Vettore_default(e, j + 1, 0) = CInt(datoRow)
                    WriteCellValue(e, j + 1, 0, valoreRowAxis, m, 4)
                Next

                l = 0

                ' Because l is still 0, offset is just (j2 - 1) * Bp1Count + (j1 - 1). Grid rows
                ' follow Bp2 and grid columns follow Bp1, both starting at 1.
                For j2 As Integer = 1 To CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).Bp2Count
                    For j1 As Integer = 1 To CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).Bp1Count
                        Dim offset As Integer = l
                        ' Cells are stored row-major from byte_inizio, BytesSingolaVar bytes apart.
                        ' With Bp1Count 8, j2 = 3 and j1 = 5, offset = 2*8 + 4 = 20, which gives
                        ' byte 40 for 2-byte cells.
                        offset = offset + (j2 - 1) * CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).Bp1Count
                        offset = offset + (j1 - 1)

                        ' The byte address is byte_inizio.QByte + offset * BytesSingolaVar. dato
                        ' is declared at the top of the Sub and is overwritten on every iteration.
                        If Not ReadValueFromBytes(e, ArrayBp1, CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).byte_inizio.QByte + offset * CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).BytesSingolaVar, ApplicationState.Calibrations(e).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(e).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), dato, leggiDaDevice) Then
                            Exit Sub
                        End If
                        Dim valoretemp As Double
                        ' Body cells are scaled with the table's own row 2 description, not with
                        ' an axis row.
                        valoretemp = ScaleRawValue(dato, .riga(2), CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).BytesSingolaVar, CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).Signed)

                        StartupModule.ContentArray.Vettore_visualizzato(e, j2, j1) = CInt(dato)
                        StartupModule.ContentArray.Vettore_default(e, j2, j1) = CInt(dato)
                        WriteCellValue(e, j2, j1, valoretemp, m, 2)
                    Next
                Next
                ' The corner cell takes the values colour. The header loops below start at index
                ' 1, so they never recolour it.
                ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(0, 0, LandaVik.LorneNex.COLORE_VALORI)

                ' For example, if row 3's VarName is "RPM" and row 4's is "Load", the reversed
                ' case gives " RPM \ Load " and the other case gives " Load \ RPM ".
                If ApplicationState.CalibrationEditors(e).Grid_Filter.ProtonicReversal Then
                    n = " " & Trim(CType(.riga(3), GallaNor.RigaClass).VarName) & " \ " & Trim(CType(.riga(4), GallaNor.RigaClass).VarName) & " "
                Else
                    n = " " & Trim(CType(.riga(4), GallaNor.RigaClass).VarName) & " \ " & Trim(CType(.riga(3), GallaNor.RigaClass).VarName) & " "
                End If
                ApplicationState.CalibrationEditors(e).Grid_Filter.SetCelltext(0, 0, n, "")

                For i As Integer = 1 To CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).Bp1Count
                    ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(0, i, LandaVik.LorneNex.COLORE_INTESTAZIONI)
                Next

                For i As Integer = 1 To CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).Bp2Count
                    ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(i, 0, LandaVik.LorneNex.COLORE_INTESTAZIONI)
                Next
                For j2 As Integer = 1 To CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).Bp2Count
                    For j1 As Integer = 1 To CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).Bp1Count
                        ApplicationState.CalibrationEditors(e).Grid_Filter.SetFilteredCellBackColor(j2, j1, LandaVik.LorneNex.COLORE_VALORI)
                    Next
                Next

                ' Marks the table object as already read.
                CType(ArrayBp1, GallaNor.OggettoDescrittoreClass).GiaLetto = True

            End With

            SetBpsInEditPhase(e, False)

            ' The grid switches to the array view only when the vector flag is not set.
            If IsVectorFlagSet(e) = False Then SetArrayCalibrationView(e, True)

            UpdateChartLayout(e, m)
            UpdateObjectLabel(e, m)

            ' The label pairs each table axis name with the matching axis object's display
            ' identifier. It selects the identifier with LanguageIndex + 1.
            ApplicationState.CalibrationEditors(e).InfoAssiCondivisi.Text = Trim(CType(ArrayBp1.riga(3), GallaNor.RigaClass).VarName) & "=" & CType(ArrayBp2, GallaNor.OggettoDescrittoreClass).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1) & " ; " & Trim(CType(ArrayBp1.riga(4), GallaNor.RigaClass).VarName) & "=" & CType(ArrayBp3, GallaNor.OggettoDescrittoreClass).DisplayIdentifierOggetto(ApplicationState.LanguageIndex + 1)
            ApplicationState.CalibrationEditors(e).Grid_Filter.SetFirstDisplayedBp2(1)

            CalibrationGrid.GridCalibration.RefreshBreakpointVisibility(e, m, True, False)
            ' Clears the modified-object index so that the table starts with no pending edit.
            ApplicationState.Calibrations(e).MEMO_indice_oggetto_modificato = 0


            UpdateToolbarButtons(e, m)

            ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON11"), False)
            ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON12"), True)
            ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON13"), True)
            ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON14"), True)
            ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON21"), False)



            ' BUTTON03 is shown only for writable calibrations, but it always starts disabled.
            ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON03"), Not ApplicationState.Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag)
            ApplicationState.CalibrationEditors(e).SetToolbarItemEnable(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON03"), False)
            ' altezza righe visualizzate

            ApplicationState.CalibrationEditors(e).Grid_layout.RowStyles(0).Height = 0
            ' Setting height and width to zero collapses the first row and column of Grid_layout.
            ApplicationState.CalibrationEditors(e).Grid_layout.ColumnStyles(0).Width = 0

            ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON26"), False) '  simulazzione
            ApplicationState.CalibrationEditors(e).SetToolbarItemVisibility(ApplicationState.CalibrationEditors(e).ToolStripVettore.Items("BUTTON40"), False) '  opzioni animazioni


            ' CALCOLO PRESENZA DI ANIMAZIONI

            Dim sCleanedName As String = CType(ArrayBp2.riga(3), GallaNor.RigaClass).ReferenceChannelStatTabOFactoryName


            ' Each axis's reference channel name starts from that axis object's row 3 and is then
            ' resolved through the table object. Argument 3 is used for the column axis and 4 for
            ' the row axis.
            sCleanedName = ResolveReferenceChannelName(ArrayBp1, 3, sCleanedName)

            Dim sCleanedName1 As String = CType(ArrayBp3.riga(3), GallaNor.RigaClass).ReferenceChannelStatTabOFactoryName

            sCleanedName1 = ResolveReferenceChannelName(ArrayBp1, 4, sCleanedName1)

            ' VB's Or and And do not short-circuit, so both StoElfNameValidoRigido checks run even
            ' when TabelType is 0. Animation is allowed for TabelType 0, or for TabelType 1 when
            ' both names pass against channel 1's base.
            If ApplicationState.Calibrations(e).BasicCalibrationInfo.TabelType = 0 Or (ApplicationState.Calibrations(e).BasicCalibrationInfo.TabelType = 1 And
                (ApplicationState.Calibrations(e).ECTCommObj.StoElfNameValidoRigido(ApplicationState.Calibrations(e).CanaliAnimazioni(1).DbMisBasePuro_get(), sCleanedName) And ApplicationState.Calibrations(e).ECTCommObj.StoElfNameValidoRigido(ApplicationState.Calibrations(e).CanaliAnimazioni(1).DbMisBasePuro_get(), sCleanedName1))) Then


                ' OK
                ArrayBp1.riga(3) = ArrayBp2.riga(3)

                ' The table's axis rows 3 and 4 now refer to the axis objects' row 3, so later
                ' lookups through ArrayBp1 see the axis definitions.
                ArrayBp1.riga(4) = ArrayBp3.riga(3)

                ' Row heights are recalculated after the flag changes because UpdateTableRowHeight
                ' runs in both branches.
                ApplicationState.Calibrations(e).extern_animation_referenceOK = True
                UpdateTableRowHeight(e)

                SetAnimationActive(e, True)
                SetAnimationAvailable(e, True)
                BpGridLayout.CalibrationCommands.RefreshButtonVisibility(e)

            Else

                ApplicationState.Calibrations(e).extern_animation_referenceOK = False
                UpdateTableRowHeight(e)

                SetAnimationActive(e, False)
                SetAnimationAvailable(e, False)
                BpGridLayout.CalibrationCommands.RefreshButtonVisibility(e)


            End If

            ' Clears the last found breakpoint positions and reinitialises the variable sources of
            ' animation channels 0 to 2 before any new lookup.
            ApplicationState.Calibrations(e).LastBp2_trovato = 0
            ApplicationState.Calibrations(e).LastBp1_trovato = 0
            ApplicationState.Calibrations(e).CanaliAnimazioni(0).VarAddressAndSize.VarSource.Initialize()
            ApplicationState.Calibrations(e).CanaliAnimazioni(1).VarAddressAndSize.VarSource.Initialize()
            ApplicationState.Calibrations(e).CanaliAnimazioni(2).VarAddressAndSize.VarSource.Initialize()

            ' The chart layout is updated a second time here, after the animation state may have
            ' changed.
            UpdateChartLayout(e, m)
            ' texty is never assigned in this Sub, so it still holds its default False at this
            ' point.
            ColorizeComparison(e, True, texty, False)

            ApplicationState.Calibrations(e).LastDatoX_Grid(1) = ""
            ApplicationState.Calibrations(e).LastDatoX_Grid(2) = ""
            ' Stores the corner colour in the colour vector to match the grid's corner cell.
            StartupModule.ContentArray.Vettore_colori(e, 0, 0) = LandaVik.LorneNex.COLORE_VALORI

            ' The caller passes o = True to keep the existing memo matrix and toolbar state.
            If Not o Then
                ResetMemoMatrix(e)
                UpdateToolbarState(e, m)
            End If
            ' The error display is refreshed whatever the value of o.
            UpdateErrorDisplay(e, m, False)

        End Sub
    End Module
End Namespace
