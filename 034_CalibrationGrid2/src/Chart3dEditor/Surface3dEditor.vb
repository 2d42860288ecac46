' Lays out a 3D surface chart for one calibration editor and keeps its text labels and point
' markers in step with the grid editor. ArrangeChartPanels rebuilds the chart's panel list and
' appends two hidden cross watermarks. It stores their positions, 0 and 1, in the editor state so
' later code can find them. UpdateLabelTexts reads the grid's current cell and the animated
' working point, writes both into chart labels 0 and 1, and may widen the stored bp1/bp2 ranges.
' UpdateWatermarks projects selected cells and the two crosses from surface data through the chart
' axes into pixel positions, and EditPointPaintCallback reruns both after each paint. The ten
' public colour settings are read from and written to the device settings store under the
' "3DColours" section.
Option Strict Off
Option Explicit On
Imports GallaNor
Imports LandaVik
Imports TalvaLor
Imports Nevron.GraphicsCore
Imports Nevron.Chart
Imports Nevron.Chart.WinForm
Imports App.State
Imports App.Data
Imports CalibrationGrid2
Imports DeviceHelpers


Namespace Chart3dEditor
Partial Module Surface3dEditor
    Private originalMouseDownColor As System.Drawing.Color = System.Drawing.Color.FromArgb(0, 0, 255)
    Private borderMouseDownColor As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 0, 0)
    Private chart3dState As Integer
    ''' <summary>
    ''' One dot bitmap per device index, created by UpdateWatermarks and shared by every selection
    ''' watermark it adds in that call; the previous bitmap for the device is disposed and replaced
    ''' on each call, so only the latest one lives.
    ''' </summary>
    Private dotBitmaps As New Dictionary(Of Integer, Bitmap)

    ''' <summary>
    ''' Colour settings, one Integer each, filled by LoadChartSettings through Val on the stored
    ''' text, so non-numeric text yields 0, and written back unchanged by SaveChartSettings.
    ''' </summary>
    Public BackgroundSetting As Integer
    Public SurfaceSetting As Integer
    Public GridSetting As Integer
    Public WallsSetting As Integer
    ''' <summary>
    ''' These three map to the keys BP1-Edit, BP2-Edit and Value-Edit; the three Anim fields below
    ''' map to the keys ending in -Anim.
    ''' </summary>
    Public Bp1EditSetting As Integer
    Public Bp2EditSetting As Integer
    Public ValueEditSetting As Integer
    Public Bp1AnimSetting As Integer
    Public Bp2AnimSetting As Integer
    Public ValueAnimSetting As Integer



    ''' <summary>
    ''' Rebuilds the panel list of editor m's Chart3d from scratch in a fixed order: X label, Y
    ''' label, legend, chart, then the two cross watermarks. A negative m returns at once, and
    ''' nothing happens unless all four panel arguments are non-null, so the inner null checks
    ''' always pass when reached.
    ''' </summary>
    Friend Sub ArrangeChartPanels(ByVal m As Integer, ByVal modalChart As NChart, ByVal X_label1 As NLabel, ByVal Y_label2 As NLabel, ByVal legend1 As NLegend)
        ' *************************************
        ' * Chart initialization
        '*************************************

        If m < 0 Then Exit Sub
        If Not modalChart Is Nothing And Not legend1 Is Nothing And Not X_label1 Is Nothing And Not Y_label2 Is Nothing Then

            'Clear any precreated panels from the panel
            ApplicationState.CalibrationEditors(m).Chart3d.Panels.Clear()


            'Add X label to the title panel
            If Not X_label1 Is Nothing Then
                ApplicationState.CalibrationEditors(m).Chart3d.Panels.Add(X_label1)
                ' DockMode None keeps the label out of the docking layout, so it does not take a
                ' strip from the chart area.
                X_label1.DockMode = PanelDockMode.None
                X_label1.Padding = New NMarginsL(5, 0, 5, 0)
            End If

            'Add Y label to the content panel
            If Not Y_label2 Is Nothing Then
                ApplicationState.CalibrationEditors(m).Chart3d.Panels.Add(Y_label2)
                Y_label2.DockMode = PanelDockMode.None
                Y_label2.Padding = New NMarginsL(5, 0, 5, 0)
            End If


            If Not legend1 Is Nothing Then
                ApplicationState.CalibrationEditors(m).Chart3d.Panels.Add(legend1)
                ' A chart wider than tall docks the legend on the right, otherwise on top; for
                ' example 800x400 gives Right, 400x800 gives Top, and equal sides also give Top.
                If ApplicationState.CalibrationEditors(m).Chart3d.Width > ApplicationState.CalibrationEditors(m).Chart3d.Height Then
                    legend1.DockMode = PanelDockMode.Right
                Else
                    legend1.DockMode = PanelDockMode.Top
                End If
                legend1.Padding = New NMarginsL(1, 1, 5, 5)
            End If

            If Not modalChart Is Nothing Then
                ApplicationState.CalibrationEditors(m).Chart3d.Panels.Add(modalChart)
                'If the chart is a cartesian one, set it's sizing mode so that diagram and axes don't overlap
                Dim chart_panel_padding_left As Single = 0
                Dim chart_panel_padding_top As Single = 0
                Dim chart_panel_padding_right As Single = 0
                Dim chart_panel_padding_bottom As Single = 0

                If legend1.DockMode = PanelDockMode.Right Then
                    If Not legend1 Is Nothing Then
                        chart_panel_padding_right = 0
                    Else
                        chart_panel_padding_right = 0
                    End If
                Else
                    If Not legend1 Is Nothing Then
                        chart_panel_padding_bottom = 0
                    Else
                        chart_panel_padding_bottom = 0
                    End If
                End If

                ' Only an unset BoundsMode is replaced: a flat cartesian chart gets Stretch, any
                ' 3D or non-cartesian chart gets Fit, and a mode already set by the caller is
                ' kept.
                If modalChart.BoundsMode = BoundsMode.None Then
                    If modalChart.Enable3D = False AndAlso TypeOf modalChart Is NCartesianChart Then modalChart.BoundsMode = BoundsMode.Stretch Else modalChart.BoundsMode = BoundsMode.Fit
                End If

                ' Fill lets the chart take whatever area the docked legend leaves.
                modalChart.DockMode = PanelDockMode.Fill

                'Set up the padding of the chart panel
                modalChart.Padding = New NMarginsL(New NLength(chart_panel_padding_left, NRelativeUnit.ParentPercentage), _
                                                  New NLength(chart_panel_padding_top, NRelativeUnit.ParentPercentage), _
                                                  New NLength(chart_panel_padding_right, NRelativeUnit.ParentPercentage), _
                                                  New NLength(chart_panel_padding_bottom, NRelativeUnit.ParentPercentage))
            End If
            ' The blue cross marks the grid's current cell and the red cross the animated working
            ' point; both start hidden until UpdateWatermarks moves and shows them.
            ' UpdateWatermarks removes every watermark above index 1, so these two must stay the
            ' first watermarks added.
            ApplicationState.CalibrationEditors(m).Chart3d.Panels.Add(CreateBlueWatermark())
            ApplicationState.CalibrationEditors(m).Index_Of_3d_Edit_watermark = 0
            ApplicationState.CalibrationEditors(m).Chart3d.Panels.Add(CreateRedWatermark())
            ApplicationState.CalibrationEditors(m).Index_Of_3d_WorkingPoint_watermark = 1
            'bring the current surface into the front
            ApplicationState.CalibrationEditors(m).Chart3d.Watermarks.Item(ApplicationState.CalibrationEditors(m).Index_Of_3d_WorkingPoint_watermark).BringToFront()
            ApplicationState.CalibrationEditors(m).Chart3d.Watermarks.Item(ApplicationState.CalibrationEditors(m).Index_Of_3d_Edit_watermark).BringToFront()
        End If
    End Sub


    ''' <summary>
    ''' Refreshes the colour fields from the store before PanelInizialize3d rebuilds the panel for
    ''' index.
    ''' </summary>
    Public Sub ReloadSettingsAndRefresh(ByVal index As Integer)
        LoadChartSettings()

        PanelInizialize3d(index)
    End Sub

    ''' <summary>
    ''' Rebuilds the panel only when the device is in 3D mode; otherwise nothing happens.
    ''' </summary>
    Public Sub RefreshChart(ByVal DevNum As Integer)
        If Not CalibrationGridModule.Is3dVisualization(DevNum) Then Exit Sub
        PanelInizialize3d(DevNum)

    End Sub

    ''' <summary>
    ''' Lighter refresh than RefreshChart: it rewrites the two labels and repositions the markers
    ''' without rebuilding the panel. It is skipped outside 3D mode or when matrix3d has upper bound
    ''' 0 in its first dimension.
    ''' </summary>
    Public Sub RefreshEditPoints(ByVal devnum As Integer, ObjNum As Integer)
        If Not CalibrationGridModule.Is3dVisualization(devnum) Then Exit Sub

        If UBound(ApplicationState.Calibrations(devnum).Dati3d.matrix3d, 1) = 0 Then Exit Sub
        UpdateLabelTexts(devnum)

        UpdateWatermarks(devnum, ObjNum)
    End Sub

    ''' <summary>
    ''' Writes the edit-point line into label 0 and the working-point line into label 1, each as bp1
    ''' name = value ; bp2 name = value ; value name = value. It also stores the grid's current cell
    ''' indices in ChartVar_bp1_corrente and ChartVar_bp2_corrente and may widen the stored bp1/bp2
    ''' min and max, so callers reading those ranges can see them grow after each call.
    ''' </summary>
    Public Sub UpdateLabelTexts(ByVal devnum As Integer)
        If Not CalibrationGridModule.Is3dVisualization(devnum) Then Exit Sub
        ' At least two labels are needed because indices 0 and 1 are written below without further
        ' checks.
        If ApplicationState.CalibrationEditors(devnum).Chart3d.Labels.Count < 2 Then Exit Sub


        ' When matrix3d has upper bound 0 in its first dimension, both labels are blanked instead
        ' of showing values.
        If UBound(ApplicationState.Calibrations(devnum).Dati3d.matrix3d, 1) = 0 Then
            ApplicationState.CalibrationEditors(devnum).Chart3d.Labels.Item(0).Text = ""
            ApplicationState.CalibrationEditors(devnum).Chart3d.Labels.Item(1).Text = ""
        Else
            Dim bp2_corrente As Integer, bp1_corrente As Integer
            ' The out arguments come back in bp2, bp1 order, the reverse of the names used
            ' everywhere else.
            ApplicationState.CalibrationEditors(devnum).Grid_Filter.GetCurrentCellBPsIndexes(bp2_corrente, bp1_corrente)

            ApplicationState.Calibrations(devnum).ChartVar_bp1_corrente = bp1_corrente
            ApplicationState.Calibrations(devnum).ChartVar_bp2_corrente = bp2_corrente


            With ApplicationState.CalibrationEditors(devnum).Chart3d
                Dim bp1_m$, bp2_m$, vr_m$
                Dim indice_oggetto As Integer


                bp1_m$ = ""
                bp2_m$ = ""
                vr_m$ = ""

                indice_oggetto = ApplicationState.Calibrations(devnum).indice_oggetto
                ' An object index of 0 exits here and leaves the labels unchanged, skipping the
                ' Refresh below, although the current cell indices were already stored above.
                If indice_oggetto = 0 Then Exit Sub


                Dim oggetto As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(devnum).OGGETTI_ARRAY(indice_oggetto)

                ' Rows 3, 4 and 2 of the object descriptor supply the bp1, bp2 and value names
                ' that prefix each number in the labels.
                bp1_m$ = Trim(CType(oggetto.riga(3), RigaClass).VarName)
                bp2_m$ = Trim(CType(oggetto.riga(4), RigaClass).VarName)
                vr_m$ = Trim(CType(oggetto.riga(2), RigaClass).VarName)
                oggetto = Nothing

                Dim indice_colonna_bp2_minimo As Integer, indice_colonna_bp1_minimo As Integer
                Dim indice_riga_bp1_minimo As Integer
                Dim valore_cella As Double
                Dim bp1corrente As Double
                Dim bp2corrente As Double
                indice_colonna_bp1_minimo = CalibrationGridModule.GetDimensionKind(devnum, indice_oggetto, 0, 1)
                indice_riga_bp1_minimo = CalibrationGridModule.GetDimensionKind(devnum, indice_oggetto, 1, 0)
                indice_colonna_bp2_minimo = CalibrationGridModule.GetDimensionKind(devnum, indice_oggetto, 1, 1)

                ' The bp1 value is parsed from the grid cell at (0, current bp1 index) and the bp2
                ' value from the cell at (current bp2 index, 0). A value outside the stored range
                ' widens it; for example, bp1_min 0 and bp1_max 100 with a current value of 120
                ' become 0 and 120.
                valore_cella = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(devnum).Grid_Filter.GetCelltext(0, ApplicationState.Calibrations(devnum).ChartVar_bp1_corrente))
                bp1corrente = valore_cella
                If bp1corrente > ApplicationState.Calibrations(devnum).Dati3d.bp1_max Then ApplicationState.Calibrations(devnum).Dati3d.bp1_max = bp1corrente
                If bp1corrente < ApplicationState.Calibrations(devnum).Dati3d.bp1_min Then ApplicationState.Calibrations(devnum).Dati3d.bp1_min = bp1corrente


                valore_cella = CalibrationGridModule.ParseTrailingValue(ApplicationState.CalibrationEditors(devnum).Grid_Filter.GetCelltext(ApplicationState.Calibrations(devnum).ChartVar_bp2_corrente, 0))
                bp2corrente = valore_cella
                If bp2corrente > ApplicationState.Calibrations(devnum).Dati3d.bp2_max Then ApplicationState.Calibrations(devnum).Dati3d.bp2_max = bp2corrente
                If bp2corrente < ApplicationState.Calibrations(devnum).Dati3d.bp2_min Then ApplicationState.Calibrations(devnum).Dati3d.bp2_min = bp2corrente

                ' These are the first visible bp1 and bp2 indices; subtracting them turns grid
                ' indices into matrix3d indices. For example, a first visible bp1 index of 3 and a
                ' current bp1 index of 5 give matrix row 2.
                Dim row_bp2, Col_bp1 As Integer
                row_bp2 = CalibrationGridModule.GetFirstVisibleBp1Index(devnum, indice_oggetto)
                Col_bp1 = CalibrationGridModule.GetFirstVisibleBp2Index(devnum, indice_oggetto)
                Dim val_corr As Double = 0.0
                ' The cell value is read only when both converted indices fall inside matrix3d's
                ' bounds; otherwise val_corr stays 0.0 and the label shows 0. The value is taken
                ' from the y member of the Point3d.
                If (ApplicationState.Calibrations(devnum).ChartVar_bp1_corrente - row_bp2 >= 0 And ApplicationState.Calibrations(devnum).ChartVar_bp1_corrente - row_bp2 <= UBound(ApplicationState.Calibrations(devnum).Dati3d.matrix3d, 1) And ApplicationState.Calibrations(devnum).ChartVar_bp2_corrente - Col_bp1 >= 0 And ApplicationState.Calibrations(devnum).ChartVar_bp2_corrente - Col_bp1 <= UBound(ApplicationState.Calibrations(devnum).Dati3d.matrix3d, 2)) Then
                    Dim point1_3d_corr As TalvaLor.Calibration.Point3d = ApplicationState.Calibrations(devnum).Dati3d.matrix3d(ApplicationState.Calibrations(devnum).ChartVar_bp1_corrente - row_bp2, ApplicationState.Calibrations(devnum).ChartVar_bp2_corrente - Col_bp1)

                    val_corr = point1_3d_corr.y
                End If

                ApplicationState.CalibrationEditors(devnum).Chart3d.Labels.Item(0).Visible = True
                ApplicationState.CalibrationEditors(devnum).Chart3d.Labels.Item(0).Text = App.Menus.MenuTextHelper.GetMenuItemText("frmWinEditor", "EDITPOINT", Nothing) & " " & bp1_m$ & " = " & LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(bp1corrente, 3, ".") & " ; " & bp2_m$ & " = " & LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(bp2corrente, 3, ".") & " ; " & vr_m$ & " = " & LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(val_corr, 3, ".")
                ' The working-point line looks up matrix3d with the animated BP indices. Its first
                ' two numbers come from the animated x and y values, not from grid cell text.
                If ApplicationState.Calibrations(devnum).ChartVar_ValidAnimationPoint Then

                    val_corr = 0.0
                    ' Uses the same bounds test as the edit point, with the same first-visible
                    ' offsets; out of range leaves val_corr at 0.0.
                    If (ApplicationState.Calibrations(devnum).ChartVar_animated_x_BP - row_bp2 >= 0 And ApplicationState.Calibrations(devnum).ChartVar_animated_y_BP - Col_bp1 >= 0 And ApplicationState.Calibrations(devnum).ChartVar_animated_x_BP - row_bp2 <= UBound(ApplicationState.Calibrations(devnum).Dati3d.matrix3d, 1) And ApplicationState.Calibrations(devnum).ChartVar_animated_y_BP - Col_bp1 <= UBound(ApplicationState.Calibrations(devnum).Dati3d.matrix3d, 2)) Then

                        Dim point1_3d_corr As TalvaLor.Calibration.Point3d = ApplicationState.Calibrations(devnum).Dati3d.matrix3d(ApplicationState.Calibrations(devnum).ChartVar_animated_x_BP - row_bp2, ApplicationState.Calibrations(devnum).ChartVar_animated_y_BP - Col_bp1)
                        val_corr = point1_3d_corr.y
                    End If

                    ApplicationState.CalibrationEditors(devnum).Chart3d.Labels.Item(1).Visible = True
                    ApplicationState.CalibrationEditors(devnum).Chart3d.Labels.Item(1).Text = App.Menus.MenuTextHelper.GetMenuItemText("frmWinEditor", "WORKINGPOINT", Nothing) & " " & bp1_m$ & " = " & LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(ApplicationState.Calibrations(devnum).ChartVar_animated_x_Val, 3, ".") & " ; " & bp2_m$ & " = " & LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(ApplicationState.Calibrations(devnum).ChartVar_animated_y_Val, 3, ".") & " ; " & vr_m$ & " = " & LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(val_corr, 3, ".")

                Else
                    ' Without a valid animation point, label 1 is emptied but its Visible flag is
                    ' left as it was.
                    ApplicationState.CalibrationEditors(devnum).Chart3d.Labels.Item(1).Text = ""
                End If
                ApplicationState.CalibrationEditors(devnum).Chart3d.Refresh()
            End With
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the small dot markers for every selected grid cell and moves the two crosses to the
    ''' grid's current cell and the animated working point. Each point goes from data value to axis
    ''' model coordinate to view pixel to watermark parent coordinate before it becomes a watermark
    ''' Location. Returns early outside 3D mode, when matrix3d has upper bound 0 in its first
    ''' dimension, or when the surface grid size does not match the object's visible bp counts.
    ''' </summary>
    Public Sub UpdateWatermarks(ByVal devnum As Integer, ObjNum As Integer)
        If Not CalibrationGridModule.Is3dVisualization(devnum) Then Exit Sub

        If UBound(ApplicationState.Calibrations(devnum).Dati3d.matrix3d, 1) = 0 Then Exit Sub
        Dim start_row_bp2, start_col_bp1 As Integer
        start_row_bp2 = CalibrationGridModule.GetFirstVisibleBp1Index(devnum, ObjNum)
        start_col_bp1 = CalibrationGridModule.GetFirstVisibleBp2Index(devnum, ObjNum)

        Dim b As Bitmap
        Dim e As Graphics
        Dim c As Color = Color.White

        Dim p As Pen
        Dim bkBrush As Brush

        With ApplicationState.CalibrationEditors(devnum).Chart3d

            Dim obj_index_0_based As Integer
            ' Watermarks above index 1 are the dots from the previous call; removing from the end
            ' keeps the crosses at 0 and 1 in place.
            Do While (.Watermarks.Count > 2)
                .Watermarks.RemoveAt(.Watermarks.Count - 1)
            Loop
            ' The old dot bitmap is disposed only after the watermarks that drew from it have been
            ' removed.
            Dim oldDots As Bitmap = Nothing
            If dotBitmaps.TryGetValue(devnum, oldDots) Then
                oldDots.Dispose()
                dotBitmaps.Remove(devnum)
            End If

            ' Retrieve the chart and surface series
            Dim modalChart As NChart                    'Declare a chart variable
            Dim p1_screen As New NPointF()
            Dim p1_model As New NPointF()
            Dim p1_model_3D As New NVector3DF()
            Dim point3d As New NVector3DF()
            ' Only the first chart and its first series are used, and that series is taken as an
            ' NGridSurfaceSeries.
            modalChart = .Charts.Item(0)
            'Get the chart's surface series
            Dim surfaceSeries As NGridSurfaceSeries = modalChart.Series.Item(0)

            ' Skips drawing when the surface was built for a different object or range. GridSizeX
            ' must equal Bp1Count minus the first visible bp1 index plus 1, and GridSizeZ the same
            ' for bp2. For example, Bp1Count 10 with a first visible index of 3 requires GridSizeX
            ' 8.
            If surfaceSeries.Data.GridSizeX <> CType(ApplicationState.Calibrations(devnum).OGGETTI_ARRAY(ObjNum), OggettoDescrittoreClass).Bp1Count - start_row_bp2 + 1 Or surfaceSeries.Data.GridSizeZ <> CType(ApplicationState.Calibrations(devnum).OGGETTI_ARRAY(ObjNum), OggettoDescrittoreClass).Bp2Count - start_col_bp1 + 1 Then Exit Sub

            ' One transformation, built from the current view context and projection, serves every
            ' point in this call, so all markers use the same camera state.
            Dim modelTransformation As Nevron.Chart.NModel3DToViewTransformation = New Nevron.Chart.NModel3DToViewTransformation(.View.Context, modalChart.Projection)
            ' A 7x7 ARGB bitmap gets a white dot with a blue outline drawn in the rectangle
            ' (0,0,6,6), which keeps the pen inside the bitmap's pixels.
            Dim sfw As Integer = 7
            b = New Bitmap(sfw, sfw, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
            ' The bitmap is stored before drawing so the next call can dispose it; every dot
            ' watermark below shares this one bitmap.
            dotBitmaps(devnum) = b
            e = Graphics.FromImage(b)
            p = New Pen(Color.Blue)
            bkBrush = New System.Drawing.SolidBrush(c)
            e.FillEllipse(bkBrush, New Rectangle(0, 0, sfw - 1, sfw - 1))
            e.DrawEllipse(p, New Rectangle(0, 0, sfw - 1, sfw - 1))

            Dim GeneratedWatermark As NWatermark
            Dim bp2_corr_index, bp1_corr_index As Integer
            Dim lista_celle_selezionate As New List(Of GallaNor.EvneZa.GridBPsIndexes)
            ' Selected cells are offset by the first visible indices to map them onto the surface
            ' grid, and a cell outside 0 to GridSize-1 on either axis gets no dot.
            ApplicationState.CalibrationEditors(devnum).Grid_Filter.GetSelectedCells(lista_celle_selezionate)
            For Each bpindex As GallaNor.EvneZa.GridBPsIndexes In lista_celle_selezionate
                bp1_corr_index = bpindex.Bp1Index_Base1 - start_row_bp2
                bp2_corr_index = bpindex.Bp2Index_Base1 - start_col_bp1
                If bp1_corr_index >= 0 And bp1_corr_index < surfaceSeries.Data.GridSizeX And bp2_corr_index >= 0 And bp2_corr_index < surfaceSeries.Data.GridSizeZ Then

                    ' Each in-range selected cell gets its own watermark, added after the two
                    ' crosses so it lands at watermark index 2 or higher, where the next call's
                    ' trimming loop removes it.
                    GeneratedWatermark = New NWatermark()
                    GeneratedWatermark.FillStyle = New NImageFillStyle(b)
                    'Turn the border off
                    With GeneratedWatermark
                        .StandardFrameStyle.InnerBorderWidth = New NLength(0, NGraphicsUnit.Pixel)

                        'Set the content panel's content alignment
                        .ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter

                        ' X and Z come from the series' axis value lists and Y from the surface
                        ' data at that cell, so the dot sits on the drawn surface point.
                        point3d.X = CSng(surfaceSeries.XValues.GetDoubleValue(bp1_corr_index))
                        point3d.Y = CSng(surfaceSeries.Data.GetDoubleValue(bp1_corr_index, bp2_corr_index))
                        point3d.Z = CSng(surfaceSeries.ZValues.GetDoubleValue(bp2_corr_index))
                        'Transform it to a point in model space
                        p1_model_3D.X = modalChart.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, point3d.X)
                        p1_model_3D.Y = modalChart.Axis(StandardAxis.PrimaryY).TransformScaleToModel(False, point3d.Y)
                        p1_model_3D.Z = modalChart.Axis(StandardAxis.Depth).TransformScaleToModel(False, point3d.Z)
                        'Transform the point in model space to a view space point
                        modelTransformation.Transform(p1_model_3D, p1_screen)
                        'The position of the points as calculated does not take into
                        'account the surface series DataOffset and the watermark's Size
                        'So we have to adjust the points accordingly
                        .TransformViewPointToParent(p1_screen)

                        'Position the watermark
                        .Location = New NPointL(New NLength(p1_screen.X, NGraphicsUnit.Pixel), New NLength(p1_screen.Y, NGraphicsUnit.Pixel))
                        'Make sure the content panel is visible
                        .Visible = True
                        'Add the content panel to the panels of the chart

                        ApplicationState.CalibrationEditors(devnum).Chart3d.Panels.Add(GeneratedWatermark)
                    End With



                End If
            Next

            ' The crosses are fetched by the indices stored in ArrangeChartPanels: the edit index,
            ' used for the grid filter's current cell, and the working-point index, used for the
            ' animated point.
            Dim _objGridWatermark_filter As NWatermark = ApplicationState.CalibrationEditors(devnum).Chart3d.Watermarks.Item(ApplicationState.CalibrationEditors(devnum).Index_Of_3d_Edit_watermark)
            Dim _objGridWatermark_3d As NWatermark = ApplicationState.CalibrationEditors(devnum).Chart3d.Watermarks.Item(ApplicationState.CalibrationEditors(devnum).Index_Of_3d_WorkingPoint_watermark)

            '******visualizzo segnaposto cella filter (finestra modella grid filter)
            obj_index_0_based = ApplicationState.CalibrationEditors(devnum).extern_current_x_index
            ' The locals obj_index_0_based and bp1_corr_index are reused here for X and Z. The
            ' extern indices are used as surface indices directly, with no first-visible offset.
            ' The blue cross moves only when both are non-negative and inside the grid; otherwise
            ' it keeps its last position and visibility.
            bp1_corr_index = ApplicationState.CalibrationEditors(devnum).extern_current_z_index

            If obj_index_0_based > -1 And bp1_corr_index > -1 And surfaceSeries.Data.GridSizeX > obj_index_0_based And surfaceSeries.Data.GridSizeZ > bp1_corr_index Then

                'Retrieve the surface point positions
                point3d.X = CSng(surfaceSeries.XValues.GetDoubleValue(obj_index_0_based))
                point3d.Y = CSng(surfaceSeries.Data.GetDoubleValue(obj_index_0_based, bp1_corr_index))
                point3d.Z = CSng(surfaceSeries.ZValues.GetDoubleValue(bp1_corr_index))
                'Transform it to a point in model space
                p1_model_3D.X = modalChart.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, point3d.X)
                p1_model_3D.Y = modalChart.Axis(StandardAxis.PrimaryY).TransformScaleToModel(False, point3d.Y)
                p1_model_3D.Z = modalChart.Axis(StandardAxis.Depth).TransformScaleToModel(False, point3d.Z)
                'Transform the point in model space to a view space point
                modelTransformation.Transform(p1_model_3D, p1_screen)
                'The position of the points as calculated does not take into
                'account the surface series DataOffset and the watermark's Size
                'So we have to adjust the points accordingly

                _objGridWatermark_filter.TransformViewPointToParent(p1_screen)

                'Position the watermark
                _objGridWatermark_filter.Location = New NPointL(New NLength(p1_screen.X, NGraphicsUnit.Pixel), New NLength(p1_screen.Y, NGraphicsUnit.Pixel))

                'Make sure the content panel is visible
                _objGridWatermark_filter.Visible = True

            End If
            '******visualizzo segnaposto cella 3d_working

            If ApplicationState.Calibrations(devnum).ChartVar_ValidAnimationPoint Then
                ' The animated BP indices are offset like the selected cells, then clamped so the
                ' red cross sits on the surface edge when the working point lies outside the
                ' visible range. For example, with GridSizeX 8, an offset index of -2 becomes 0
                ' and 12 becomes 7. Without a valid animation point, the red cross is left as it
                ' was, not hidden.
                obj_index_0_based = ApplicationState.Calibrations(devnum).ChartVar_animated_x_BP - start_row_bp2
                bp1_corr_index = ApplicationState.Calibrations(devnum).ChartVar_animated_y_BP - start_col_bp1
                If obj_index_0_based > surfaceSeries.Data.GridSizeX Then
                    obj_index_0_based = surfaceSeries.Data.GridSizeX - 1
                ElseIf obj_index_0_based < 0 Then
                    obj_index_0_based = 0
                End If
                If bp1_corr_index > surfaceSeries.Data.GridSizeZ Then
                    bp1_corr_index = surfaceSeries.Data.GridSizeZ - 1
                ElseIf bp1_corr_index < 0 Then
                    bp1_corr_index = 0
                End If
                If surfaceSeries.Data.GridSizeX > obj_index_0_based And surfaceSeries.Data.GridSizeZ > bp1_corr_index Then

                    'Retrieve the surface point positions
                    point3d.X = CSng(surfaceSeries.XValues.GetDoubleValue(obj_index_0_based))
                    point3d.Y = CSng(surfaceSeries.Data.GetDoubleValue(obj_index_0_based, bp1_corr_index))
                    point3d.Z = CSng(surfaceSeries.ZValues.GetDoubleValue(bp1_corr_index))
                    'Transform it to a point in model space
                    p1_model_3D.X = modalChart.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, point3d.X)
                    p1_model_3D.Y = modalChart.Axis(StandardAxis.PrimaryY).TransformScaleToModel(False, point3d.Y)
                    p1_model_3D.Z = modalChart.Axis(StandardAxis.Depth).TransformScaleToModel(False, point3d.Z)
                    'Transform the point in model space to a view space point
                    modelTransformation.Transform(p1_model_3D, p1_screen)
                    'The position of the points as calculated does not take into
                    'account the surface series DataOffset and the watermark's Size
                    'So we have to adjust the points accordingly

                    _objGridWatermark_3d.TransformViewPointToParent(p1_screen)

                    'Position the watermark
                    _objGridWatermark_3d.Location = New NPointL(New NLength(p1_screen.X, NGraphicsUnit.Pixel), New NLength(p1_screen.Y, NGraphicsUnit.Pixel))

                    'Make sure the content panel is visible
                    _objGridWatermark_3d.Visible = True


                End If

            End If

            ' The pen, brush and Graphics are disposed here, but bitmap b stays alive in
            ' dotBitmaps because the dot fill styles still draw from it.
            p.Dispose()
            bkBrush.Dispose()
            ' Dispose off the graphics object.
            e.Dispose()

        End With
    End Sub

    ''' <summary>
    ''' Each field is read for the current device from the 3DColours section under its own key; Val
    ''' keeps the leading number of the returned text, so non-numeric text gives 0.
    ''' </summary>
    Public Sub LoadChartSettings()
        '******rendering 3d
        BackgroundSetting = Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "Background"))

        SurfaceSetting = Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "Surface"))
        GridSetting = Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "Grid"))
        WallsSetting = Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "Walls"))

        Bp1EditSetting = Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "BP1-Edit"))
        Bp2EditSetting = Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "BP2-Edit"))
        ValueEditSetting = Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "Value-Edit"))

        Bp1AnimSetting = Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "BP1-Anim"))
        Bp2AnimSetting = Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "BP2-Anim"))
        ValueAnimSetting = Val(StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "Value-Anim"))
    End Sub

    ''' <summary>
    ''' Writes the same ten keys to the same section, so a key renamed here must also be renamed in
    ''' LoadChartSettings, or the value will not load back.
    ''' </summary>
    Public Sub SaveChartSettings()
        '******rendering 3d
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "Background", BackgroundSetting)
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "Surface", SurfaceSetting)
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "Grid", GridSetting)
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "Walls", WallsSetting)

        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "BP1-Edit", Bp1EditSetting)
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "BP2-Edit", Bp2EditSetting)
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "Value-Edit", ValueEditSetting)

        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "BP1-Anim", Bp1AnimSetting)
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "BP2-Anim", Bp2AnimSetting)
        StartupModule.DeviceXmlStore.Salva_Settaggi(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.CurrentDeviceId, "3DColours", "Value-Anim", ValueAnimSetting)
    End Sub

    ''' <summary>
    ''' Blue cross with a half arm width of 1, created hidden and without an inner border;
    ''' ArrangeChartPanels adds it first, as the edit watermark.
    ''' </summary>
    Public Function CreateBlueWatermark() As NWatermark
        Dim watermark As New NWatermark() With {.Visible = False}
        Dim crossBitmap As Bitmap = CreateCrossBitmap(Color.Blue, 1)
        watermark.FillStyle = New NImageFillStyle(crossBitmap)
        watermark.StandardFrameStyle.InnerBorderWidth = New NLength(0, NGraphicsUnit.Pixel)
        watermark.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter
        Return watermark
    End Function

    ''' <summary>
    ''' Red cross with a half arm width of 3, so its arms are thicker than the blue cross's; it
    ''' stays hidden until UpdateWatermarks positions it.
    ''' </summary>
    Public Function CreateRedWatermark() As NWatermark
        Dim watermark As New NWatermark() With {.Visible = False}
        Dim crossBitmap As Bitmap = CreateCrossBitmap(Color.Red, 3)
        watermark.FillStyle = New NImageFillStyle(crossBitmap)
        watermark.StandardFrameStyle.InnerBorderWidth = New NLength(0, NGraphicsUnit.Pixel)
        watermark.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter
        Return watermark
    End Function

    ''' <summary>
    ''' Draws a white cross one pixel wider on each side and then a coloured cross over it, on a
    ''' 30x30 ARGB bitmap whose other pixels stay transparent, giving a white outline. For example,
    ''' halfWidth 1 gives coloured arms 2 px wide inside a white band 4 px wide, both centred on
    ''' 14.5. The caller owns the returned bitmap.
    ''' </summary>
    Private Function CreateCrossBitmap(ByVal fillColor As Color, ByVal halfWidth As Integer) As Bitmap
        Dim bitmapSize As Integer = 30
        Dim crossBitmap As New Bitmap(bitmapSize, bitmapSize, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(crossBitmap)
        Dim fillBrush As Brush = New SolidBrush(Color.FromArgb(255, 255, 255, 255))
        g.FillPolygon(fillBrush, GetCrossPolygon(New RectangleF(0, 0, CSng(bitmapSize - 1), CSng(bitmapSize - 1)), halfWidth + 1))
        fillBrush.Dispose()
        fillBrush = New SolidBrush(fillColor)
        g.FillPolygon(fillBrush, GetCrossPolygon(New RectangleF(0, 0, CSng(bitmapSize - 1), CSng(bitmapSize - 1)), halfWidth))
        fillBrush.Dispose()
        g.Dispose()
        Return crossBitmap
    End Function

    ''' <summary>
    ''' Returns the 12 corners of a plus sign that spans bounds, traced clockwise on screen from the
    ''' top of the vertical arm, with each arm 2 times halfWidth wide and centred. For bounds 0 to
    ''' 29 and halfWidth 3, both arms span 11.5 to 17.5.
    ''' </summary>
    Private Function GetCrossPolygon(ByVal bounds As RectangleF, ByVal halfWidth As Integer) As PointF()
        Dim innerLeft As Single = bounds.X + bounds.Width / 2.0F - halfWidth
        Dim innerRight As Single = bounds.X + bounds.Width / 2.0F + halfWidth
        Dim innerTop As Single = bounds.Y + bounds.Height / 2.0F - halfWidth
        Dim innerBottom As Single = bounds.Y + bounds.Height / 2.0F + halfWidth
        Dim points(11) As PointF
        points(0) = New PointF(innerLeft, bounds.Y)
        points(1) = New PointF(innerRight, bounds.Y)
        points(2) = New PointF(innerRight, innerTop)
        points(3) = New PointF(bounds.Right, innerTop)
        points(4) = New PointF(bounds.Right, innerBottom)
        points(5) = New PointF(innerRight, innerBottom)
        points(6) = New PointF(innerRight, bounds.Bottom)
        points(7) = New PointF(innerLeft, bounds.Bottom)
        points(8) = New PointF(innerLeft, innerBottom)
        points(9) = New PointF(bounds.X, innerBottom)
        points(10) = New PointF(bounds.X, innerTop)
        points(11) = New PointF(innerLeft, innerTop)
        Return points
    End Function

    ''' <summary>
    ''' Paint callback tied to one editor window: after the chart paints, it refreshes that window's
    ''' labels and markers for its current object, so marker positions follow the projection of the
    ''' latest paint, and then recalculates the chart layout.
    ''' </summary>
    Private Class EditPointPaintCallback
        Inherits NPaintCallback

        ''' <summary>
        ''' The editor whose myWindowIndex selects the calibration slot and whose Chart3d gets its
        ''' layout recalculated.
        ''' </summary>
        Private ChartValCart_sub As DalmeTra.CalibC


        Sub New(ByVal ChartValCarte As DalmeTra.CalibC)
            ChartValCart_sub = ChartValCarte
        End Sub

        'After each paint, refresh the labels and the markers of the edited points
        Public Overrides Sub OnAfterPaint(ByVal panel As NPanel, ByVal e As NPanelPaintEventArgs)
            ' The window index is used directly as the calibration index, and the object index is
            ' read again on every paint, so a change of object is picked up on the next paint.
            Dim numero_finestra As Integer = ChartValCart_sub.myWindowIndex
            Dim ObjNum As Integer = ApplicationState.Calibrations(numero_finestra).indice_oggetto

            UpdateLabelTexts(numero_finestra)

            UpdateWatermarks(numero_finestra, ObjNum)
            ' The layout is recalculated after UpdateWatermarks has added and moved the watermark
            ' panels.
            ChartValCart_sub.Chart3d.RecalcLayout()

        End Sub
    End Class

    ''' <summary>
    ''' Plain pair of Double coordinates with no behaviour.
    ''' </summary>
    Public Structure DoublePoint
        Public X As Double
        Public Y As Double
    End Structure

End Module
End Namespace
