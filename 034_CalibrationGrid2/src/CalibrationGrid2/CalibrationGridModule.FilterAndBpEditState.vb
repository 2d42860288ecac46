' Scales, formats and compares calibration grid cell values, builds their tooltips, and switches
' filter-grid state and editor layout for one calibration window. Raw integers come from
' StartupModule.ContentArray and pass through the selected object's riga Scaling and Format before
' they are compared or shown. Calibration data and flags live in ApplicationState.Calibrations,
' while the controls live in ApplicationState.CalibrationEditors, and both are indexed by the same
' reader index. Several methods raise a suppression flag (eventEnabled or
' extern_inibisci_evento_modifica_selezione) around a programmatic grid change and lower it
' afterward, then refresh the toolbar.
Imports System.Math
Imports LandaVik
Imports System.Data.SqlClient
Imports ECTDbClassLibrary
Imports GallaNor
Imports System.Xml.Schema
Imports DevComponents.DotNetBar.Controls
Imports System.Drawing
Imports ZalreTra
Imports App.State
Imports App.Data
Imports App.Security
Imports BpGridLayout

Namespace CalibrationGrid2
Partial Module CalibrationGridModule
    ''' <summary>
    ''' Tells whether one breakpoint cell holds the same value in two calibrations. The first
    ''' calibration's memberCompareMode picks how: 0 treats all cells as equal, 1 compares raw
    ''' stored integers, and any other value compares the scaled, formatted text. Each calibration
    ''' uses its own last selected object and its own riga entry, so two different raw values can
    ''' compare equal when their scalings yield the same displayed text.
    ''' </summary>
    Public Function CellValuesEqual(ByVal _NumCalibrazione As Integer, ByVal _NumCalibrazione2 As Integer, ByVal _NumeroBp1 As Integer, ByVal _NumeroBp2 As Integer) As Boolean

        If ApplicationState.Calibrations(_NumCalibrazione).memberCompareMode = 0 Then Return True

        If ApplicationState.Calibrations(_NumCalibrazione).memberCompareMode = 1 Then
            Return (StartupModule.ContentArray.Vettore_default(_NumCalibrazione, _NumeroBp1, _NumeroBp2) = StartupModule.ContentArray.Vettore_default(_NumCalibrazione2, _NumeroBp1, _NumeroBp2))
        End If

        Dim Indice_OggettoBp1 As Integer
        Dim Indice_OggettoBp2 As Integer

        Dim _DR As Double
        Dim _DR2 As Double

        Dim Riga_InCorso As Integer
        Dim riga_InCorso2 As Integer

        Dim _String1 As String = ""
        Dim _String2 As String = ""


        ' The last selected object, not indice_oggetto, supplies the scaling and format for this
        ' comparison.
        Riga_InCorso = ApplicationState.Calibrations(_NumCalibrazione).indice_ultimo_oggetto_selezionato

        ' GetDimensionKind returns the index of the riga entry whose Scaling and Format apply to
        ' this breakpoint pair.
        Indice_OggettoBp1 = GetDimensionKind(_NumCalibrazione, Riga_InCorso, _NumeroBp1, _NumeroBp2)

        With ApplicationState.Calibrations(_NumCalibrazione).OGGETTI_ARRAY(Riga_InCorso)

            ' CULng throws OverflowException if the stored value is negative, so raw cell values
            ' are expected to be non-negative here.
            _DR = .riga(Indice_OggettoBp1).Scaling.BintoingDouble_X(CULng(StartupModule.ContentArray.Vettore_default(_NumCalibrazione, _NumeroBp1, _NumeroBp2)), .BytesSingolaVar, .Signed)
            _String1 = LandaVik.StringModule.FORMATTA_VALORE(_DR, .riga(Indice_OggettoBp1).Format)

        End With

        riga_InCorso2 = ApplicationState.Calibrations(_NumCalibrazione2).indice_ultimo_oggetto_selezionato

        Indice_OggettoBp2 = GetDimensionKind(_NumCalibrazione2, riga_InCorso2, _NumeroBp1, _NumeroBp2)
        With ApplicationState.Calibrations(_NumCalibrazione2).OGGETTI_ARRAY(riga_InCorso2)

            _DR2 = .riga(Indice_OggettoBp2).Scaling.BintoingDouble_X(CULng(StartupModule.ContentArray.Vettore_default(_NumCalibrazione2, _NumeroBp1, _NumeroBp2)), .BytesSingolaVar, .Signed)
            _String2 = LandaVik.StringModule.FORMATTA_VALORE(_DR2, .riga(Indice_OggettoBp2).Format)

        End With

        ' Both strings pass through TOGLI_ZERI_INIZIALI_E_FINALI and then a binary, case-sensitive
        ' comparison. Because values are compared after formatting, differences below the
        ' displayed precision count as equal.
        Return StrComp(LandaVik.StringModule.TOGLI_ZERI_INIZIALI_E_FINALI(_String1), LandaVik.StringModule.TOGLI_ZERI_INIZIALI_E_FINALI(_String2), CompareMethod.Binary) = 0

    End Function

    ''' <summary>
    ''' Converts a stored integer to its engineering value through the given row's Scaling, using
    ''' the object's byte width and sign.
    ''' </summary>
    Public Function ScaleRawValue(ByVal _Valore As ULong, ByVal _Riga As GallaNor.RigaClassFromDatabase, ByVal _ByteSingolaVar As Integer, ByVal _Signed As Boolean) As Double

        Return _Riga.Scaling.BintoingDouble_X(_Valore, _ByteSingolaVar, _Signed)

    End Function
    ''' <summary>
    ''' Marks a filtered cell as white text on a black background.
    ''' </summary>
    Public Sub HighlightFilteredCell(ByVal _IndiceReader As Integer, ByVal _VecNumber As Integer, ByVal _ColumnNumber As Integer)
        ApplicationState.CalibrationEditors(_IndiceReader).Grid_Filter.SetFilteredCellForeColor(_VecNumber, _ColumnNumber, Color.White)
        ApplicationState.CalibrationEditors(_IndiceReader).Grid_Filter.SetFilteredCellBackColor(_VecNumber, _ColumnNumber, Color.Black)
        ApplicationState.CalibrationEditors(_IndiceReader).Grid_Filter.SetFilteredCellForeColor(_VecNumber, _ColumnNumber, Color.White)

    End Sub
    Public Sub SetFilterEnabled(ByVal _IndiceReader As Integer, ByVal _Valore As Boolean)

        ApplicationState.CalibrationEditors(_IndiceReader).Grid_Filter.SetEnabled(_Valore)

    End Sub
    Public Function IsFilterEnabled(ByVal _IndiceReader As Integer) As Boolean

        Return ApplicationState.CalibrationEditors(_IndiceReader).Grid_Filter.GetEnabled()

    End Function
    ''' <summary>
    ''' eventEnabled is False only while SetBPsCount runs, so grid event handlers that check it
    ''' ignore this programmatic update. There is no Try/Finally, so an exception would leave events
    ''' disabled.
    ''' </summary>
    Public Sub UpdateBpsCount(ByVal _IndiceReader As Integer, ByVal _ColumnNumber As Integer, ByVal _VecNumber As Integer, ByVal OggettoSelezionatoString As String)

        ApplicationState.CalibrationEditors(_IndiceReader).eventEnabled = False

        ApplicationState.CalibrationEditors(_IndiceReader).Grid_Filter.SetBPsCount(_ColumnNumber, _VecNumber, OggettoSelezionatoString)

        ApplicationState.CalibrationEditors(_IndiceReader).eventEnabled = True

    End Sub
    ''' <summary>
    ''' Restores the standard column header height on the main filter grid. The next two methods do
    ''' the same for the row-0 and column-0 breakpoint grids.
    ''' </summary>
    Public Sub ResetFilterHeaderHeight(ByVal _IndiceReader As Integer)

        ApplicationState.CalibrationEditors(_IndiceReader).Grid_Filter.SetStandardColumnHeaderHeight()

    End Sub
    Public Sub ResetBpRow0HeaderHeight(ByVal _IndiceReader As Integer)

        ApplicationState.CalibrationEditors(_IndiceReader).BPGrid_Row0_Filter.SetStandardColumnHeaderHeight()

    End Sub
    Public Sub ResetBpColumn0HeaderHeight(ByVal _IndiceReader As Integer)

        ApplicationState.CalibrationEditors(_IndiceReader).BPGrid_Column0_Filter.SetStandardColumnHeaderHeight()

    End Sub
    ''' <summary>
    ''' Sets a cell tooltip to the displayed value. When that value differs from the baseline value,
    ''' the baseline is appended in parentheses. For example, a displayed 12.5 against a default of
    ''' 10 gives "12.5 (10)".
    ''' </summary>
    Public Sub UpdateCellToolTip(ByVal _IndiceReader As Integer, ByVal _vet As Integer, ByVal _vet2 As Integer, ByVal _Colonna As Integer)

        ' Index 0 in either dimension is treated as a header position, so it gets no tooltip.
        If _vet = 0 Or _vet2 = 0 Then Exit Sub

        Dim Indice_Oggetto As Integer = ApplicationState.Calibrations(_IndiceReader).indice_oggetto

        ' Object index 0 means no object is selected, so there is nothing to scale with.
        If Indice_Oggetto = 0 Then Exit Sub

        Dim _String As String = ""
        Dim _String2 As String = ""
        Dim Valore_reale As Integer = 0
        Dim _DR As Double
        Dim _DR2 As Double

        With ApplicationState.Calibrations(_IndiceReader).OGGETTI_ARRAY(Indice_Oggetto)

            ' When a reference calibration is loaded, the baseline comes from its default vector
            ' instead of this calibration's own default vector.
            If ApplicationState.Calibrations(_IndiceReader).ReferenceCalibrationLoaded Then
                Valore_reale = StartupModule.ContentArray.Vettore_default(ApplicationState.Calibrations(_IndiceReader).ReferenceCalibrationIndex, _vet, _vet2)
            Else
                Valore_reale = StartupModule.ContentArray.Vettore_default(_IndiceReader, _vet, _vet2)
            End If

            _DR = ScaleRawValue(CULng(Valore_reale), .riga(_Colonna), .BytesSingolaVar, .Signed)
            _DR2 = ScaleRawValue(CULng(StartupModule.ContentArray.Vettore_visualizzato(_IndiceReader, _vet, _vet2)), .riga(_Colonna), .BytesSingolaVar, .Signed)


            _String = LandaVik.StringModule.FORMATTA_VALORE(_DR, .riga(_Colonna).Format)
            _String2 = LandaVik.StringModule.FORMATTA_VALORE(_DR2, .riga(_Colonna).Format)

            ' The check uses scaled Doubles, not formatted strings, so a difference hidden by the
            ' format still shows the parenthesized form, such as "1.0 (1.0)".
            If _DR = _DR2 Then
                ApplicationState.CalibrationEditors(_IndiceReader).Grid_Filter.SetCellToolTipText(_vet, _vet2, _String2)
            Else
                ApplicationState.CalibrationEditors(_IndiceReader).Grid_Filter.SetCellToolTipText(_vet, _vet2, _String2 & " (" & _String & ")")
            End If

        End With

    End Sub



    Public Function AreBpsInEditPhase(ByVal _IndiceReader As Integer) As Boolean

        Return ApplicationState.Calibrations(_IndiceReader).BPsInFaseEditazione

    End Function
    ''' <summary>
    ''' Both edit-menu items, the separator and modificamenu, are recomputed on every change. They
    ''' are visible only when the form and calibration are loaded, Vettoreflag is set, and
    ''' breakpoints are not being edited.
    ''' </summary>
    Public Sub SetBpsInEditPhase(ByVal _IndiceReader As Integer, ByVal value As Boolean)

        ApplicationState.Calibrations(_IndiceReader).BPsInFaseEditazione = value
        ApplicationState.CalibrationEditors(_IndiceReader).modificamenu_separator.Visible = ApplicationState.Calibrations(_IndiceReader).FormLoaded And ApplicationState.Calibrations(_IndiceReader).CalibrazioneCaricata And ApplicationState.Calibrations(_IndiceReader).Vettoreflag And Not ApplicationState.Calibrations(_IndiceReader).BPsInFaseEditazione
        ApplicationState.CalibrationEditors(_IndiceReader).modificamenu.Visible = ApplicationState.Calibrations(_IndiceReader).FormLoaded And ApplicationState.Calibrations(_IndiceReader).CalibrazioneCaricata And ApplicationState.Calibrations(_IndiceReader).Vettoreflag And Not ApplicationState.Calibrations(_IndiceReader).BPsInFaseEditazione

    End Sub
    ''' <summary>
    ''' Keeps the breakpoint selection consistent with the visible window of the object at
    ''' CurrentElement. In edit phase, selected breakpoint indices are raised to the first visible
    ''' ones. Outside edit phase, cells outside the visible coordinates are deselected with
    ''' selection events suppressed.
    ''' </summary>
    Public Sub SyncBpSelection(ByVal _IndiceReader As Integer, ByVal CurrentElement As Integer)

        ' DirectCast throws InvalidCastException if the array entry is not an
        ' OggettoDescrittoreClass.
        Dim AbsoluteBp2 As Integer = GetFirstVisibleBp2Index(_IndiceReader, CurrentElement)
        Dim AbsoluteBp1 As Integer = GetFirstVisibleBp1Index(_IndiceReader, CurrentElement)

        If ApplicationState.Calibrations(_IndiceReader).BPsInFaseEditazione Then

            ' This only ever raises the index. For example, a selected Bp2 of 3 with the first
            ' visible at 5 becomes 5, while 7 stays 7.
            If ApplicationState.CalibrationEditors(_IndiceReader).Bp2_Selezionato_Base1 < AbsoluteBp2 Then
                ApplicationState.CalibrationEditors(_IndiceReader).Bp2_Selezionato_Base1 = AbsoluteBp2
            End If

            If ApplicationState.CalibrationEditors(_IndiceReader).Bp1_Selezionato_Base1 < AbsoluteBp1 Then
                ApplicationState.CalibrationEditors(_IndiceReader).Bp1_Selezionato_Base1 = AbsoluteBp1
            End If


            ApplicationState.CalibrationEditors(_IndiceReader).Grid_Filter.VerificaSoloUnBpSelezionato(CurrentElement)

        Else

            ApplicationState.CalibrationEditors(_IndiceReader).extern_inibisci_evento_modifica_selezione = True

            ApplicationState.CalibrationEditors(_IndiceReader).Grid_Filter.DeselectCellsOnInvisibleCoordinates(AbsoluteBp2, AbsoluteBp1)

            ApplicationState.CalibrationEditors(_IndiceReader).extern_inibisci_evento_modifica_selezione = False

        End If

        ' The toolbar is refreshed in both branches because the selection may have changed.
        CalibrationCommands.RefreshGridToolbarState(_IndiceReader)

    End Sub
    Public Function GetFirstVisibleBp1Index(ByVal _IndiceReader As Integer, ByVal _IndiceOggetto As Integer) As Integer

        Return DirectCast(ApplicationState.Calibrations(_IndiceReader).OGGETTI_ARRAY(_IndiceOggetto), OggettoDescrittoreClass).Primo_Bp1_Visibile

    End Function
    Public Function GetFirstVisibleBp2Index(ByVal _IndiceReader As Integer, ByVal _IndiceOggetto As Integer) As Integer

        Return DirectCast(ApplicationState.Calibrations(_IndiceReader).OGGETTI_ARRAY(_IndiceOggetto), OggettoDescrittoreClass).Primo_Bp2_Visibile

    End Function

    ''' <summary>
    ''' Clears the filter grid selection without firing the selection-change handling, then
    ''' refreshes the toolbar for the empty selection.
    ''' </summary>
    Public Sub ClearGridSelection(ByVal _IndiceReader As Integer)

        ApplicationState.CalibrationEditors(_IndiceReader).extern_inibisci_evento_modifica_selezione = True

        ApplicationState.CalibrationEditors(_IndiceReader).Grid_Filter.ClearSelection()

        ApplicationState.CalibrationEditors(_IndiceReader).extern_inibisci_evento_modifica_selezione = False

        CalibrationCommands.RefreshGridToolbarState(_IndiceReader)

    End Sub

    ''' <summary>
    ''' Value True shows the array calibration view. With more than one non-reference window, or
    ''' exactly one pending, the split panes toggle exclusively and the navigation pane cannot
    ''' collapse. Otherwise Panel1 always stays shown, Panel2 is reopened if it was collapsed, and
    ''' the navigation pane may collapse.
    ''' </summary>
    Public Sub SetArrayCalibrationView(ByVal _IndiceReader As Integer, ByVal Value As Boolean)

        ' FixArrays is available only while the array view is off.
        ApplicationState.CalibrationEditors(_IndiceReader).FixArrays.Enabled = Not Value

        If CalibrationWindowManager.CountNonReferenceWindows() > 1 Or CalibrationWindowManager.PendingCount = 1 Then

            If Value Then

                ApplicationState.CalibrationEditors(_IndiceReader).MainSplitContainer1.Panel1Collapsed = True
                ApplicationState.CalibrationEditors(_IndiceReader).MainSplitContainer1.Panel2Collapsed = False
                ApplicationState.CalibrationEditors(_IndiceReader).MainNavigationPane.CanCollapse = False

            Else

                ApplicationState.CalibrationEditors(_IndiceReader).MainSplitContainer1.Panel1Collapsed = False
                ApplicationState.CalibrationEditors(_IndiceReader).MainSplitContainer1.Panel2Collapsed = True
                ApplicationState.CalibrationEditors(_IndiceReader).MainNavigationPane.CanCollapse = False

            End If

        Else

            ApplicationState.CalibrationEditors(_IndiceReader).MainSplitContainer1.Panel1Collapsed = False

            If ApplicationState.CalibrationEditors(_IndiceReader).MainSplitContainer1.Panel2Collapsed Then

                ApplicationState.CalibrationEditors(_IndiceReader).MainSplitContainer1.Panel2Collapsed = False

                ' The splitter position is restored as a percentage of the current width, with a
                ' default of 50. For example, a width of 900 at 40 percent gives 360. CInt throws
                ' if the stored setting is not numeric.
                Dim str As String = StartupModule.GpSettings.GetGeneralSetting("MainSplitContainer_SplitterPercentage", 50).settingValue
                Dim Perc As Integer = CInt(str)
                Dim TotWidth As Integer = ApplicationState.CalibrationEditors(_IndiceReader).MainSplitContainer1.Width

                ApplicationState.CalibrationEditors(_IndiceReader).MainSplitContainer1.SplitterDistance = CInt(TotWidth * (Perc / 100))

            End If

            ApplicationState.CalibrationEditors(_IndiceReader).MainNavigationPane.CanCollapse = True

        End If

        CalibrationWindowManager.ResizeNavigationPane(_IndiceReader)
        ApplicationState.CalibrationEditors(_IndiceReader).GroupBoxPrincipaleArrayCalibrazione.Visible = Value
        ApplicationState.CalibrationEditors(_IndiceReader).Refresh()

        ' The flag is stored before the trailing refresh calls, so any of them that reads
        ' Vettoreflag sees the new value.
        ApplicationState.Calibrations(_IndiceReader).Vettoreflag = Value

        AppOptions.CalibrationManager.UpdateGetBackButton(_IndiceReader)
        ApplicationState.CalibrationEditors(_IndiceReader).VerificaVisiblityRicerca()
        ApplicationState.CalibrationEditors(_IndiceReader).VerificaVisiblityModificaMenu()

    End Sub
    Public Function IsVectorFlagSet(ByVal _IndiceReader As Integer) As Boolean

        Return ApplicationState.Calibrations(_IndiceReader).Vettoreflag

    End Function
    Public Function Is3dVisualization(ByVal _IndiceReader As Integer) As Boolean

        Return ApplicationState.Calibrations(_IndiceReader).Visualizzazione3d

    End Function
    ''' <summary>
    ''' Hides the filter grid both directly and through SetGridFilterVisible, and also hides the
    ''' SplitGridE2D container that holds it.
    ''' </summary>
    Public Sub HideGridFilter(ByVal _IndiceReader As Integer)

        ApplicationState.CalibrationEditors(_IndiceReader).Grid_Filter.Visible = False
        SetGridFilterVisible(_IndiceReader, False)
        ApplicationState.CalibrationEditors(_IndiceReader).SplitGridE2D.Visible = False

    End Sub


End Module
End Namespace
