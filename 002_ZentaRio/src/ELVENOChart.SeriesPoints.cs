/*
 * Maps each chart curve, identified by its GUID string, to a LightningChart point-line series or
 * an area series, based on the line type stored in SeriesData, and sends every operation to the
 * matching collection. The four Line types go to PointLineSeries and the four Area types go to
 * AreaSeries; any other type value matches no case, so no chart work is done. AppendPoints,
 * ClearSeriesData and OffsetXValues write to both the main and overview charts, while
 * CreateSeries, SetSeriesPoint2 and the Y and nearest-point solvers work only on the main chart.
 * SetFilteredPoints filters and shifts raw data before passing it to SetSeriesPoint2, which
 * converts stair types and records the stored point count in SeriesData. A curve whose index
 * lookup gives a negative value is skipped, not reported as an error.
 */
using ElneTix;
using Microsoft.VisualBasic;
using System;
using System.Windows.Forms;
using static ElneTix.CommonEnums;

namespace ZentaRio
{
    public partial class ELVENOChart : UserControl
    {
        #region 

        /// <summary>
        /// Solves the curve's Y at Xvalue on the main chart and returns true only when the library
        /// reports Success. YMaxValue then holds the result's YMax, so where the solve gives a Y
        /// range only its top is passed out. On any other status, an unknown line type or a missing
        /// series, it returns false with YMaxValue left at 0.
        /// </summary>
        private bool TrySolveYValue(string GUIDs, double Xvalue, out double YMaxValue)
        {
            LightningChartLib.WinForms.Charting.LineSeriesValueSolveResult result = new LightningChartLib.WinForms.Charting.LineSeriesValueSolveResult();
            YMaxValue = 0;
            // Presetting NotFound makes the final check fail when no case matches or the index is
            // negative, because result is otherwise never reassigned.
            result.SolveStatus = LightningChartLib.WinForms.Charting.LineSeriesSolveStatus.NotFound;
            result.YMax = 0;
            result.YMin = 0;
            switch (SeriesData.GetLineType(GUIDs))
            {
                case ((int)LineType.Line):
                case ((int)LineType.LineStairs):
                case ((int)LineType.LineStairsInverted):
                case ((int)LineType.LineStairsMidpoint):
                    // Each index lookup is checked for a negative value before it is used to index
                    // the series collection.
                    int cpIndex = GetSeriesIndex(mainChart, GUIDs);

                    if (cpIndex >= 0)
                        result = mainChart.ViewXY.PointLineSeries[cpIndex].SolveYValueAtXValue(Xvalue);
                    break;
                case ((int)LineType.Area):
                case ((int)LineType.AreaStairs):
                case ((int)LineType.AreaStairsInverted):
                case ((int)LineType.AreaStairsMidpoint):
                    // Area curves are looked up through GetCachedAreaSeriesIndex, not
                    // GetSeriesIndex, in this method and in every method below.
                    int aIndex = GetCachedAreaSeriesIndex(mainChart, GUIDs);

                    if (aIndex >= 0)
                        result = mainChart.ViewXY.AreaSeries[aIndex].SolveYValueAtXValue(Xvalue);
                    break;
            }
            if (result.SolveStatus == LightningChartLib.WinForms.Charting.LineSeriesSolveStatus.Success)
            {
                YMaxValue = result.YMax;
                return true;
            }
            return false;
        }
        /// <summary>
        /// Empties the curve's points on both the main and overview charts. Each chart is looked up
        /// separately, so a curve found in only one of them is still cleared there.
        /// </summary>
        private void ClearSeriesData(string GUIDs)
        {
            int index;
            switch (SeriesData.GetLineType(GUIDs))
            {
                case ((int)LineType.Line):
                case ((int)LineType.LineStairs):
                case ((int)LineType.LineStairsInverted):
                case ((int)LineType.LineStairsMidpoint):
                    index = GetSeriesIndex(mainChart, GUIDs);
                    if (index >= 0)
                        mainChart.ViewXY.PointLineSeries[index].Clear();
                    index = GetSeriesIndex(overviewChart, GUIDs);
                    if (index >= 0)
                        overviewChart.ViewXY.PointLineSeries[index].Clear();
                    break;
                case ((int)LineType.Area):
                case ((int)LineType.AreaStairs):
                case ((int)LineType.AreaStairsInverted):
                case ((int)LineType.AreaStairsMidpoint):
                    index = GetCachedAreaSeriesIndex(mainChart, GUIDs);
                    if (index >= 0)
                        mainChart.ViewXY.AreaSeries[index].Clear();
                    index = GetCachedAreaSeriesIndex(overviewChart, GUIDs);
                    if (index >= 0)
                        overviewChart.ViewXY.AreaSeries[index].Clear();
                    break;
            }
        }
        /// <summary>
        /// Trova il valore più vicino nel grafico al valore specificato in ingresso
        /// </summary>
        /// <param name="GUIDs">La curva del grafico considerata</param>
        /// <param name="XValue">Il valore in ingresso</param>
        /// <param name="YValueAtX">Il valore Y della curva in XValue: tra punti allo stesso istante più vicino a XValue vale il più vicino a YValueAtX</param>
        /// <param name="NearestX">Il valore nel grafico trovato</param>
        /// <param name="YValue">Il valore Y trovato</param>
        /// <param name="PointIndex">L'indice del punto trovato</param>
        private void SolveNearestDataPoint(string GUIDs, double XValue, double YValueAtX, out double NearestX, out double YValue, out int PointIndex)
        {
            // The outputs start at zero so that every path leaves them assigned, including an
            // unknown line type or a curve missing from the main chart.
            NearestX = 0;
            YValue = 0;
            PointIndex = 0;
            switch (SeriesData.GetLineType(GUIDs))
            {
                case ((int)LineType.Line):
                case ((int)LineType.LineStairs):
                case ((int)LineType.LineStairsInverted):
                case ((int)LineType.LineStairsMidpoint):
                    int cpIndex = GetSeriesIndex(mainChart, GUIDs);
                    // When the curve is not on the main chart, the zeroed outputs are returned.
                    if (cpIndex < 0) return;
                    // For point-line curves the point nearest to XValue in X is taken (of two times equally near,
                    // the earlier); of points at that time, the one nearer to YValueAtX (the Y value solved at XValue).
                    mainChart.ViewXY.PointLineSeries[cpIndex].SolveNearestDataPointByValue(XValue, YValueAtX, out NearestX, out YValue, out PointIndex);
                    break;
                case ((int)LineType.Area):
                case ((int)LineType.AreaStairs):
                case ((int)LineType.AreaStairsInverted):
                case ((int)LineType.AreaStairsMidpoint):
                    int aIndex = GetCachedAreaSeriesIndex(mainChart, GUIDs);
                    if (aIndex >= 0)
                    {
                        // Area curves ignore YValueAtX: the nearest point comes from the Y solve at
                        // XValue, so no distance limit applies.
                        LightningChartLib.WinForms.Charting.LineSeriesValueSolveResult result = mainChart.ViewXY.AreaSeries[aIndex].SolveYValueAtXValue(XValue);
                        // YValue takes the solve's YMax, which is the top of the Y range at
                        // XValue.
                        YValue = result.YMax;
                        PointIndex = result.NearestDataPointIndex;
                        // A negative NearestDataPointIndex means no point index is available, so
                        // NearestX comes from the solve result instead of from Points, which
                        // cannot be indexed with a negative value.
                        if (PointIndex < 0)
                        {
                            NearestX = result.NearestX;
                            return;
                        }
                        // With a valid index, the X is read from the stored point itself and not
                        // from result.NearestX.
                        NearestX = mainChart.ViewXY.AreaSeries[aIndex].Points[PointIndex].X;
                    }
                    break;
            }
        }
        /// <summary>
        /// Marks the curve's data as changed on the given chart only, so refreshing both the main
        /// and overview charts takes one call per chart.
        /// </summary>
        private void InvalidateSeries(LightningChartLib.WinForms.Charting.LightningChart Chart, string GUIDs)
        {
            int index;
            switch (SeriesData.GetLineType(GUIDs))
            {
                case ((int)LineType.Line):
                case ((int)LineType.LineStairs):
                case ((int)LineType.LineStairsInverted):
                case ((int)LineType.LineStairsMidpoint):
                    index = GetSeriesIndex(Chart, GUIDs);
                    if (index < 0) return;
                    Chart.ViewXY.PointLineSeries[index].InvalidateData();
                    break;
                case ((int)LineType.Area):
                case ((int)LineType.AreaStairs):
                case ((int)LineType.AreaStairsInverted):
                case ((int)LineType.AreaStairsMidpoint):
                    index = GetCachedAreaSeriesIndex(Chart, GUIDs);
                    if (index >= 0)
                        Chart.ViewXY.AreaSeries[index].InvalidateData();
                    break;
            }
        }
        /// <summary>
        /// Turns on the library highlight for the curve on the given chart. UnhighlightSeries below
        /// undoes it and finds the series the same way, so a curve with an unknown line type is
        /// never highlighted.
        /// </summary>
        private void HighlightSeries(LightningChartLib.WinForms.Charting.LightningChart Chart, string GUIDs)
        {
            int index;
            switch (SeriesData.GetLineType(GUIDs))
            {
                case ((int)LineType.Line):
                case ((int)LineType.LineStairs):
                case ((int)LineType.LineStairsInverted):
                case ((int)LineType.LineStairsMidpoint):
                    index = GetSeriesIndex(Chart, GUIDs);
                    if (index < 0) return;
                    Chart.ViewXY.PointLineSeries[index].SetHighlight();
                    break;
                case ((int)LineType.Area):
                case ((int)LineType.AreaStairs):
                case ((int)LineType.AreaStairsInverted):
                case ((int)LineType.AreaStairsMidpoint):
                    index = GetCachedAreaSeriesIndex(Chart, GUIDs);
                    if (index >= 0)
                        Chart.ViewXY.AreaSeries[index].SetHighlight();
                    break;
            }
        }
        private void UnhighlightSeries(LightningChartLib.WinForms.Charting.LightningChart Chart, string GUIDs)
        {
            int index;
            switch (SeriesData.GetLineType(GUIDs))
            {
                case ((int)LineType.Line):
                case ((int)LineType.LineStairs):
                case ((int)LineType.LineStairsInverted):
                case ((int)LineType.LineStairsMidpoint):
                    index = GetSeriesIndex(Chart, GUIDs);
                    if (index < 0) return;
                    Chart.ViewXY.PointLineSeries[index].RemoveHighlight();
                    break;
                case ((int)LineType.Area):
                case ((int)LineType.AreaStairs):
                case ((int)LineType.AreaStairsInverted):
                case ((int)LineType.AreaStairsMidpoint):
                    index = GetCachedAreaSeriesIndex(Chart, GUIDs);
                    if (index >= 0)
                        Chart.ViewXY.AreaSeries[index].RemoveHighlight();
                    break;
            }
        }
        #endregion

        /// <summary>
        /// Adds the X and Y arrays to the end of the curve on both charts. Line curves receive the
        /// arrays directly. Area curves first have the values paired into one AreaSeriesPoint
        /// array, which is built once. The pair count comes from XValues, so YValues must be at
        /// least as long or the loop throws.
        /// </summary>
        private void AppendPoints(string GUIDs, double[] XValues, double[] YValues)
        {
            int index;
            switch (SeriesData.GetLineType(GUIDs))
            {
                case ((int)LineType.Line):
                case ((int)LineType.LineStairs):
                case ((int)LineType.LineStairsInverted):
                case ((int)LineType.LineStairsMidpoint):
                    index = GetSeriesIndex(mainChart, GUIDs);
                    if (index >= 0)
                        mainChart.ViewXY.PointLineSeries[index].AddPoints(XValues, YValues, false);
                    index = GetSeriesIndex(overviewChart, GUIDs);
                    // Returning here ends the method exactly as break would, because nothing
                    // follows the switch.
                    if (index < 0) return;
                    overviewChart.ViewXY.PointLineSeries[index].AddPoints(XValues, YValues, false);
                    break;
                case ((int)LineType.Area):
                case ((int)LineType.AreaStairs):
                case ((int)LineType.AreaStairsInverted):
                case ((int)LineType.AreaStairsMidpoint):
                    LightningChartLib.WinForms.Charting.AreaSeriesPoint[] AreaPoints = new LightningChartLib.WinForms.Charting.AreaSeriesPoint[XValues.Length];
                    for (int i = 0; i < XValues.Length; i++)
                    {
                        AreaPoints[i] = new LightningChartLib.WinForms.Charting.AreaSeriesPoint(XValues[i], YValues[i]);
                    }
                    // The same AreaPoints array is passed to the main chart and then to the
                    // overview chart.
                    index = GetCachedAreaSeriesIndex(mainChart, GUIDs);
                    if (index >= 0)
                        mainChart.ViewXY.AreaSeries[index].AddValues(AreaPoints);
                    index = GetCachedAreaSeriesIndex(overviewChart, GUIDs);
                    if (index >= 0)
                        overviewChart.ViewXY.AreaSeries[index].AddValues(AreaPoints);
                    break;
            }
        }

        /// <summary>
        /// Muove una curva lungo la X
        /// </summary>
        /// <param name="GUIDs">La cuva del grafico considerata</param>
        /// <param name="XOffset">L'offset di cui spostare la curva</param>
        private void OffsetXValues(string GUIDs, double XOffset)
        {
            int index;
            switch (SeriesData.GetLineType(GUIDs))
            {
                case ((int)LineType.Line):
                case ((int)LineType.LineStairs):
                case ((int)LineType.LineStairsInverted):
                case ((int)LineType.LineStairsMidpoint):
                    // Line curves are shifted point by point: the current X values are read back
                    // from the chart and each is rewritten as X + XOffset, so X 10 with XOffset
                    // 2.5 becomes 12.5. Y values are not touched.
                    index = GetSeriesIndex(mainChart, GUIDs);
                    if (index >= 0)
                    {
                        double[] XValues = GetChartXValuesFromGUID(mainChart, GUIDs);
                        for (int i = 0; i < XValues.Length; i++)
                        {
                            mainChart.ViewXY.PointLineSeries[index].SetXValue(i, XValues[i] + XOffset);
                        }
                    }
                    index = GetSeriesIndex(overviewChart, GUIDs);
                    if (index < 0) return;
                    // The overview chart's X values are read on their own, so each chart is
                    // shifted from its own current values.
                    double[] XValues2 = GetChartXValuesFromGUID(overviewChart, GUIDs);
                    for (int i = 0; i < XValues2.Length; i++)
                    {
                        overviewChart.ViewXY.PointLineSeries[index].SetXValue(i, XValues2[i] + XOffset);
                    }
                    break;
                case ((int)LineType.Area):
                case ((int)LineType.AreaStairs):
                case ((int)LineType.AreaStairsInverted):
                case ((int)LineType.AreaStairsMidpoint):
                    index = GetCachedAreaSeriesIndex(mainChart, GUIDs);
                    if (index >= 0)
                    {
                        // Area curves are shifted by editing the X of the point array read from
                        // the series, then clearing the series and adding the edited array back.
                        // The series therefore ends up holding the shifted points.
                        LightningChartLib.WinForms.Charting.AreaSeriesPoint[] Values = mainChart.ViewXY.AreaSeries[index].Points;
                        for (int i = 0; i < Values.Length; i++)
                        {
                            Values[i].X = Values[i].X + XOffset;
                        }
                        mainChart.ViewXY.AreaSeries[index].Clear();
                        mainChart.ViewXY.AreaSeries[index].AddValues(Values);
                    }
                    index = GetCachedAreaSeriesIndex(overviewChart, GUIDs);
                    if (index < 0) return;
                    LightningChartLib.WinForms.Charting.AreaSeriesPoint[] Values2 = overviewChart.ViewXY.AreaSeries[index].Points;
                    for (int i = 0; i < Values2.Length; i++)
                    {
                        Values2[i].X = Values2[i].X + XOffset;
                    }
                    overviewChart.ViewXY.AreaSeries[index].Clear();
                    overviewChart.ViewXY.AreaSeries[index].AddValues(Values2);
                    break;
            }
        }
        /// <summary>
        /// Calcola il valore Y della curva alla X specificata
        /// </summary>
        private LightningChartLib.WinForms.Charting.LineSeriesValueSolveResult SolveYValueAtX(string GUIDs, double XValues)
        {
            // Unlike TrySolveYValue, this returns the whole library result, so callers can inspect
            // SolveStatus, YMin and YMax. For an unknown type or a missing series, the
            // default-constructed result is returned unchanged.
            LightningChartLib.WinForms.Charting.LineSeriesValueSolveResult Res = new LightningChartLib.WinForms.Charting.LineSeriesValueSolveResult();
            switch (SeriesData.GetLineType(GUIDs))
            {
                case ((int)LineType.Line):
                case ((int)LineType.LineStairs):
                case ((int)LineType.LineStairsInverted):
                case ((int)LineType.LineStairsMidpoint):
                    int cpIndex = GetSeriesIndex(mainChart, GUIDs);
                    if (cpIndex < 0) break;
                    Res = mainChart.ViewXY.PointLineSeries[cpIndex].SolveYValueAtXValue(XValues);
                    break;
                case ((int)LineType.Area):
                case ((int)LineType.AreaStairs):
                case ((int)LineType.AreaStairsInverted):
                case ((int)LineType.AreaStairsMidpoint):
                    int aIndex = GetCachedAreaSeriesIndex(mainChart, GUIDs);
                    if (aIndex >= 0)
                        Res = mainChart.ViewXY.AreaSeries[aIndex].SolveYValueAtXValue(XValues);
                    break;
            }
            return Res;
        }


        /// <summary>
        /// Creates a hidden series on the main chart's first X axis and the given Y axis. The kind
        /// of series is chosen from lineType, not from SeriesData. The GUID is stored in both the
        /// series Tag and its title Tag. The title's own highlight is turned off, and mouse enter,
        /// leave, down and up handlers are attached. The overview chart gets no series here.
        /// </summary>
        private void CreateSeries(string GUIDs, LightningChartLib.WinForms.Charting.Axes.AxisY YAxis, int lineType)
        {
            switch (lineType)
            {
                case ((int)LineType.Line):
                case ((int)LineType.LineStairs):
                case ((int)LineType.LineStairsInverted):
                case ((int)LineType.LineStairsMidpoint):
                    LightningChartLib.WinForms.Charting.SeriesXY.PointLineSeries PolySeries = new LightningChartLib.WinForms.Charting.SeriesXY.PointLineSeries(mainChart.ViewXY, mainChart.ViewXY.XAxes[0], YAxis);
                    PolySeries.LineStyle.AntiAliasing = LightningChartLib.WinForms.Charting.LineAntialias.None;
                    PolySeries.Visible = false;
                    PolySeries.Tag = GUIDs;
                    PolySeries.Title.Tag = GUIDs;
                    PolySeries.Title.Highlight = LightningChartLib.WinForms.Charting.Highlight.None;
                    PolySeries.Title.MouseOverOn += new System.Windows.Forms.MouseEventHandler(OnSeriesTitleMouseEnter);
                    PolySeries.Title.MouseOverOff += new System.Windows.Forms.MouseEventHandler(OnSeriesTitleMouseLeave);
                    PolySeries.Title.MouseDown += new MouseEventHandler(OnSeriesTitleMouseDown);
                    PolySeries.Title.MouseUp += new MouseEventHandler(OnChartMouseUpResetTitles);
                    mainChart.ViewXY.PointLineSeries.Add(PolySeries);
                    break;
                case ((int)LineType.AreaStairs):
                case ((int)LineType.Area):
                case ((int)LineType.AreaStairsInverted):
                case ((int)LineType.AreaStairsMidpoint):
                    LightningChartLib.WinForms.Charting.SeriesXY.AreaSeries AreaSeries = new LightningChartLib.WinForms.Charting.SeriesXY.AreaSeries(mainChart.ViewXY, mainChart.ViewXY.XAxes[0], YAxis);
                    AreaSeries.Visible = false;
                    AreaSeries.Tag = GUIDs;
                    AreaSeries.Title.Tag = GUIDs;
                    AreaSeries.Title.Highlight = LightningChartLib.WinForms.Charting.Highlight.None;
                    AreaSeries.Title.MouseOverOn += new System.Windows.Forms.MouseEventHandler(OnSeriesTitleMouseEnter);
                    AreaSeries.Title.MouseOverOff += new System.Windows.Forms.MouseEventHandler(OnSeriesTitleMouseLeave);
                    AreaSeries.Title.MouseDown += new MouseEventHandler(OnSeriesTitleMouseDown);
                    AreaSeries.Title.MouseUp += new MouseEventHandler(OnChartMouseUpResetTitles);
                    // The area fill is based on the curve's minimum value from SeriesData, so the
                    // shaded region runs from that minimum to each point.
                    AreaSeries.BaseValue = SeriesData.GetMinimumValue(GUIDs);
                    mainChart.ViewXY.AreaSeries.Add(AreaSeries);
                    break;
            }
        }
        /// <summary>
        /// Applica un filtro ai punti di un grafico
        /// </summary>
        bool SetFilteredPoints(string GUIDs, double[] YData, double[] XData, double XMaxPos, SIDE Side)
        {
            // Builds chart points from raw data. When the filter for Side is enabled, only points
            // whose X lies within the inclusive min/max bounds for that side are kept. Each kept X
            // is shifted by XMaxPos, but the bounds are compared against the unshifted X. Any
            // exception, such as XData being shorter than YData, shows a message box to OwnerForm
            // and returns false.
            int PointsCount = YData.Length;

            try
            {
                LightningChartLib.WinForms.Charting.SeriesPoint[] aPoints = new LightningChartLib.WinForms.Charting.SeriesPoint[PointsCount];

                // k is the index of the last kept point, so k + 1 is the kept count. For example,
                // X values 1, 5 and 9 with bounds 2 to 8 keep only 5, which leaves k at 0 and one
                // point.
                int k = -1;
                for (int i = 0; i < PointsCount; i++)
                {
                    if (!filterEnabled[(int)Side] || (XData[i] >= filterMinValues[(int)Side] && XData[i] <= filterMaxValues[(int)Side]))
                    {
                        k++;
                        aPoints[k].X = XData[i] + XMaxPos;
                        aPoints[k].Y = YData[i];
                    }
                }
                // Without a filter every point is kept and the array is already full, so trimming
                // is needed only when filtering may have dropped points.
                if (filterEnabled[(int)Side])
                {
                    System.Array.Resize<LightningChartLib.WinForms.Charting.SeriesPoint>(ref aPoints, k + 1);
                    SeriesData.SetXValuesCount(GUIDs, (k + 1));
                }
                // SetSeriesPoint2 records the count again from the array it finally stores, and it
                // writes only to the main chart.
                SetSeriesPoint2(GUIDs, aPoints);
                return true;
            }
            catch
            {
                ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, MsgBoxStyle.OkOnly, 51, null);
                return false;
            }
        }
        /// <summary>
        /// Trasferisce in memoria una serie di punti
        /// </summary>
        /// <param name="GUIDs">Le curve da considerare</param>
        public void SetSeriesPointToMemoryChannel(string GUIDs, double[] xValues, double[] yValues)
        {
            // For the curve's original part index, replaces the CanaleTempi entry with a new
            // memory channel holding xValues and the CoordinatePuntiCanale entry with one holding
            // yValues. Each channel is sized to its own array. The chart series is not changed
            // here.
            int index = SeriesData.GetOriginalPartIndex(GUIDs);
            MainPart.CanaleTempi[index] = new MemoryBasedChannel(xValues.Length);
            MainPart.CanaleTempi[index].SetValues(xValues);
            MainPart.CoordinatePuntiCanale[index] = new MemoryBasedChannel(yValues.Length);
            MainPart.CoordinatePuntiCanale[index].SetValues(yValues);
        }

        /// <summary>
        /// Imposta i punti di una curva del grafico
        /// </summary>
        public void SetSeriesPoint2(string GUIDs, LightningChartLib.WinForms.Charting.SeriesPoint[] aPoints)
        {
            // Replaces the points of the curve's main-chart series. Line stores aPoints as given;
            // each stair type first passes them through ToStepPoints, ToStepAfterPoints or
            // ToMidpointStepPoints. Each case then records in SeriesData the length of the array
            // it stored, which for stair types is the converted length, not the original
            // aPoints.Length.
            switch (SeriesData.GetLineType(GUIDs))
            {
                case ((int)LineType.Line):
                    int cpIndex = GetSeriesIndex(mainChart, GUIDs);
                    if (cpIndex >= 0)
                    {
                        mainChart.ViewXY.PointLineSeries[cpIndex].Points = aPoints;
                        SeriesData.SetXValuesCount(GUIDs, mainChart.ViewXY.PointLineSeries[cpIndex].Points.Length);
                    }
                    break;
                case ((int)LineType.LineStairs):
                    int cpIndex2 = GetSeriesIndex(mainChart, GUIDs);
                    if (cpIndex2 >= 0)
                    {
                        mainChart.ViewXY.PointLineSeries[cpIndex2].Points = ToStepPoints(aPoints);
                        SeriesData.SetXValuesCount(GUIDs, mainChart.ViewXY.PointLineSeries[cpIndex2].Points.Length);
                    }
                    break;
                case ((int)LineType.LineStairsInverted):
                    int cpIndex3 = GetSeriesIndex(mainChart, GUIDs);
                    if (cpIndex3 >= 0)
                    {
                        mainChart.ViewXY.PointLineSeries[cpIndex3].Points = ToStepAfterPoints(aPoints);
                        SeriesData.SetXValuesCount(GUIDs, mainChart.ViewXY.PointLineSeries[cpIndex3].Points.Length);
                    }
                    break;
                case ((int)LineType.LineStairsMidpoint):
                    int cpIndex4 = GetSeriesIndex(mainChart, GUIDs);
                    if (cpIndex4 >= 0)
                    {
                        mainChart.ViewXY.PointLineSeries[cpIndex4].Points = ToMidpointStepPoints(aPoints);
                        SeriesData.SetXValuesCount(GUIDs, mainChart.ViewXY.PointLineSeries[cpIndex4].Points.Length);
                    }
                    break;
                case ((int)LineType.Area):
                    int aIndex = GetCachedAreaSeriesIndex(mainChart, GUIDs);
                    if (aIndex >= 0)
                    {
                        // Area series need AreaSeriesPoint values, so X and Y are copied into a
                        // new array of the same length. Resizing from an empty array gives the
                        // same length as allocating it directly.
                        LightningChartLib.WinForms.Charting.AreaSeriesPoint[] aPoints2 = new LightningChartLib.WinForms.Charting.AreaSeriesPoint[0];
                        System.Array.Resize<LightningChartLib.WinForms.Charting.AreaSeriesPoint>(ref aPoints2, aPoints.Length);
                        SeriesData.SetXValuesCount(GUIDs, aPoints.Length);
                        for (int i = 0; i < aPoints.Length; i++)
                        {
                            aPoints2[i].X = aPoints[i].X;
                            aPoints2[i].Y = aPoints[i].Y;
                        }
                        mainChart.ViewXY.AreaSeries[aIndex].Points = aPoints2;
                    }
                    break;
                case ((int)LineType.AreaStairs):
                    int aIndex2 = GetCachedAreaSeriesIndex(mainChart, GUIDs);
                    if (aIndex2 >= 0)
                    {
                        // Reassigning aPoints to the converted array makes both the copy loop and
                        // the stored count use the stair points.
                        aPoints = ToStepPoints(aPoints);
                        LightningChartLib.WinForms.Charting.AreaSeriesPoint[] aPoints2 = new LightningChartLib.WinForms.Charting.AreaSeriesPoint[0];
                        System.Array.Resize<LightningChartLib.WinForms.Charting.AreaSeriesPoint>(ref aPoints2, aPoints.Length);
                        SeriesData.SetXValuesCount(GUIDs, aPoints.Length);
                        for (int i = 0; i < aPoints.Length; i++)
                        {
                            aPoints2[i].X = aPoints[i].X;
                            aPoints2[i].Y = aPoints[i].Y;
                        }
                        mainChart.ViewXY.AreaSeries[aIndex2].Points = aPoints2;
                    }
                    break;
                case ((int)LineType.AreaStairsInverted):
                    int aIndex3 = GetCachedAreaSeriesIndex(mainChart, GUIDs);
                    if (aIndex3 >= 0)
                    {
                        // The copy below works the same way as in the Area case, on the points
                        // returned by ToStepAfterPoints.
                        aPoints = ToStepAfterPoints(aPoints);
                        LightningChartLib.WinForms.Charting.AreaSeriesPoint[] aPoints2 = new LightningChartLib.WinForms.Charting.AreaSeriesPoint[0];
                        System.Array.Resize<LightningChartLib.WinForms.Charting.AreaSeriesPoint>(ref aPoints2, aPoints.Length);
                        SeriesData.SetXValuesCount(GUIDs, aPoints.Length);
                        for (int i = 0; i < aPoints.Length; i++)
                        {
                            aPoints2[i].X = aPoints[i].X;
                            aPoints2[i].Y = aPoints[i].Y;
                        }
                        mainChart.ViewXY.AreaSeries[aIndex3].Points = aPoints2;
                    }
                    break;
                case ((int)LineType.AreaStairsMidpoint):
                    int aIndex4 = GetCachedAreaSeriesIndex(mainChart, GUIDs);
                    if (aIndex4 >= 0)
                    {
                        // The copy below works the same way, on the points returned by
                        // ToMidpointStepPoints.
                        aPoints = ToMidpointStepPoints(aPoints);
                        LightningChartLib.WinForms.Charting.AreaSeriesPoint[] aPoints2 = new LightningChartLib.WinForms.Charting.AreaSeriesPoint[0];
                        System.Array.Resize<LightningChartLib.WinForms.Charting.AreaSeriesPoint>(ref aPoints2, aPoints.Length);
                        SeriesData.SetXValuesCount(GUIDs, aPoints.Length);
                        for (int i = 0; i < aPoints.Length; i++)
                        {
                            aPoints2[i].X = aPoints[i].X;
                            aPoints2[i].Y = aPoints[i].Y;
                        }
                        mainChart.ViewXY.AreaSeries[aIndex4].Points = aPoints2;
                    }
                    break;
            }
        }
    }
}
