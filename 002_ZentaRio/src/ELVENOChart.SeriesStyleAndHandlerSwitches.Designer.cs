using System;
using System.Windows.Forms;
using ZentaRio;
namespace ZentaRio
{
    public partial class ELVENOChart : System.Windows.Forms.UserControl
    {
        private void ApplySeriesStyle(string seriesGuid, string title, System.Drawing.Color color, int width, bool visible)
        {
            var lineType = SeriesData.GetLineType(seriesGuid);
            switch (lineType)
            {
                case (int)LineType.Line:
                case (int)LineType.LineStairs:
                case (int)LineType.LineStairsInverted:
                case (int)LineType.LineStairsMidpoint:
                    {
                        int seriesIndex = GetSeriesIndex(mainChart, seriesGuid);
                        if (seriesIndex < 0) { break; }
                        LightningChartLib.WinForms.Charting.SeriesXY.PointLineSeries series = mainChart.ViewXY.PointLineSeries[seriesIndex];
                        series.LineStyle.Color = AdaptColorToBackground(color);
                        series.PointStyle.Color1 = AdaptColorToBackground(color);
                        series.PointStyle.Color2 = AdaptColorToBackground(color);
                        series.PointStyle.Color3 = AdaptColorToBackground(color);

                        series.LineStyle.Width = width;
                        series.PointStyle.Width = width + 1;
                        series.PointStyle.Height = width + 1;

                        series.Title.Text = title;
                        series.Title.HorizontalAlign = LightningChartLib.WinForms.Charting.AlignmentHorizontal.Right;

                        series.Title.Fill.Style = LightningChartLib.WinForms.Charting.RectFillStyle.ColorOnly;
                        series.Title.Color = System.Drawing.Color.White;
                        series.Title.Fill.Color = LightningChartLib.WinForms.Charting.ChartTools.CalcGradient(System.Drawing.Color.FromArgb(200, System.Drawing.Color.White), System.Drawing.Color.FromArgb(200, series.LineStyle.Color), 50); //SetSeriesColor
                        series.Title.Fill.GradientColor = LightningChartLib.WinForms.Charting.ChartTools.CalcGradient(System.Drawing.Color.FromArgb(200, System.Drawing.Color.Black), System.Drawing.Color.FromArgb(200, series.LineStyle.Color), 50); //SetSeriesColor

                        series.Visible = visible;
                        series.MouseOverOn -= OnLineMouseSelectRow;
                        series.MouseOverOn += OnLineMouseSelectRow;
                        series.MouseOverOff -= OnLineMouseDeselectRow;
                        series.MouseOverOff += OnLineMouseDeselectRow;
                        break;
                    }
                case (int)LineType.Area:
                case (int)LineType.AreaStairs:
                case (int)LineType.AreaStairsInverted:
                case (int)LineType.AreaStairsMidpoint:
                    {
                        int areaIndex = GetCachedAreaSeriesIndex(mainChart, seriesGuid);
                        if (areaIndex >= 0)
                        {
                            LightningChartLib.WinForms.Charting.SeriesXY.AreaSeries areaSeries = mainChart.ViewXY.AreaSeries[areaIndex];
                            areaSeries.LineStyle.Color = AdaptColorToBackground(color);
                            areaSeries.Fill.Color = AdaptColorToBackground(color);
                            areaSeries.Fill.Color = LightningChartLib.WinForms.Charting.ChartTools.CalcGradient(System.Drawing.Color.FromArgb(200, System.Drawing.Color.White), System.Drawing.Color.FromArgb(200, areaSeries.LineStyle.Color), 50); //SetSeriesColor
                            areaSeries.Fill.GradientColor = LightningChartLib.WinForms.Charting.ChartTools.CalcGradient(System.Drawing.Color.FromArgb(200, System.Drawing.Color.Black), System.Drawing.Color.FromArgb(200, areaSeries.LineStyle.Color), 50); //SetSeriesColor
                            areaSeries.LineStyle.Width = width;
                            areaSeries.PointStyle.Width = width + 1;
                            areaSeries.PointStyle.Height = width + 1;

                            areaSeries.Title.Text = title;
                            areaSeries.Title.HorizontalAlign = LightningChartLib.WinForms.Charting.AlignmentHorizontal.Right;
                            areaSeries.Title.VerticalAlign = LightningChartLib.WinForms.Charting.AlignmentVertical.Bottom;

                            areaSeries.Title.Fill.Style = LightningChartLib.WinForms.Charting.RectFillStyle.ColorOnly;
                            areaSeries.Title.Color = System.Drawing.Color.White;
                            areaSeries.Title.Fill.Color = LightningChartLib.WinForms.Charting.ChartTools.CalcGradient(System.Drawing.Color.FromArgb(200, System.Drawing.Color.White), System.Drawing.Color.FromArgb(200, areaSeries.LineStyle.Color), 50); //SetSeriesColor
                            areaSeries.Title.Fill.GradientColor = LightningChartLib.WinForms.Charting.ChartTools.CalcGradient(System.Drawing.Color.FromArgb(200, System.Drawing.Color.Black), System.Drawing.Color.FromArgb(200, areaSeries.LineStyle.Color), 50); //SetSeriesColor
                            areaSeries.Visible = visible;
                            areaSeries.MouseOverOn -= OnLineMouseSelectRow;
                            areaSeries.MouseOverOn += OnLineMouseSelectRow;
                            areaSeries.MouseOverOff -= OnLineMouseDeselectRow;
                            areaSeries.MouseOverOff += OnLineMouseDeselectRow;
                        }
                        break;
                    }
            }
        }

        public void ClonedSeriesToZoomChartOnCurrentZoomXAxis(string GUIDs, LightningChartLib.WinForms.Charting.Axes.AxisY axisY2, bool Visible)
        {
            var axisX = overviewChart.ViewXY.XAxes[0];
            var lineType = SeriesData.GetLineType(GUIDs);
            switch (lineType)
            {
                case (int)LineType.Line:
                case (int)LineType.LineStairs:
                case (int)LineType.LineStairsInverted:
                case (int)LineType.LineStairsMidpoint:
                    {
                        RemoveSeriesFromChart(overviewChart, GUIDs);
                        int index = GetSeriesIndex(mainChart, GUIDs);
                        if (index >= 0)
                        {
                            var v_Source = mainChart.ViewXY.PointLineSeries[index];
                            var v_NewSerie = new LightningChartLib.WinForms.Charting.SeriesXY.PointLineSeries(overviewChart.ViewXY, axisX, axisY2);
                            v_NewSerie.LineStyle.AntiAliasing = LightningChartLib.WinForms.Charting.LineAntialias.None;
                            v_NewSerie.Tag = v_Source.Tag;
                            v_NewSerie.LineStyle.Width = v_Source.LineStyle.Width;
                            v_NewSerie.PointStyle.Width = v_Source.LineStyle.Width + 1;
                            v_NewSerie.PointStyle.Height = v_Source.LineStyle.Width + 1;

                            v_NewSerie.LineStyle.Color = v_Source.LineStyle.Color;
                            v_NewSerie.PointStyle.Color1 = v_Source.LineStyle.Color;
                            v_NewSerie.PointStyle.Color2 = v_Source.LineStyle.Color;
                            v_NewSerie.PointStyle.Color3 = v_Source.LineStyle.Color;
                            v_NewSerie.AllowUserInteraction = false;
                            double width = System.Windows.Forms.Screen.FromControl(this).WorkingArea.Width;
                            if (v_Source.Points.Length < width)
                            {
                                v_NewSerie.AddPoints(v_Source.Points, false);
                            }
                            else
                            {
                                double[] X;
                                double[] Y;
                                int count;

                                var _X = v_Source.GetXValues();
                                var _Y = v_Source.GetYValues();
                                count = (int)(v_Source.Points.Length / width);
                                if (count < 1) { count = 1; }
                                X = new double[0];
                                Y = new double[0];
                                Array.Resize(ref X, (int)(width * 2));
                                Array.Resize(ref Y, (int)(width * 2));
                                var Step = -1;

                                for (int i = 0; i < v_Source.Points.Length; i += count)
                                {
                                    Step++;
                                    X[Step] = _X[i];
                                    Y[Step] = _Y[i];
                                }
                                Array.Resize(ref X, Step + 1);
                                Array.Resize(ref Y, Step + 1);

                                v_NewSerie.AddPoints(X, Y, false);
                            }

                            v_NewSerie.Visible = Visible;
                            overviewChart.ViewXY.PointLineSeries.Add(v_NewSerie);
                        }
                        break;
                    }
                case (int)LineType.Area:
                case (int)LineType.AreaStairs:
                case (int)LineType.AreaStairsInverted:
                case (int)LineType.AreaStairsMidpoint:
                    {
                        RemoveSeriesFromChart(overviewChart, GUIDs);

                        int areaIndex = GetCachedAreaSeriesIndex(mainChart, GUIDs);

                        if (areaIndex >= 0)
                        {
                            var v_Source = mainChart.ViewXY.AreaSeries[areaIndex];
                            var v_NewSerie = new LightningChartLib.WinForms.Charting.SeriesXY.AreaSeries(overviewChart.ViewXY, axisX, axisY2);

                            v_NewSerie.Tag = v_Source.Tag;
                            v_NewSerie.LineStyle.Width = v_Source.LineStyle.Width;
                            v_NewSerie.PointStyle.Width = v_Source.LineStyle.Width + 1;
                            v_NewSerie.PointStyle.Height = v_Source.LineStyle.Width + 1;

                            v_NewSerie.PointStyle.Color1 = v_Source.LineStyle.Color;
                            v_NewSerie.PointStyle.Color2 = v_Source.LineStyle.Color;
                            v_NewSerie.PointStyle.Color3 = v_Source.LineStyle.Color;

                            v_NewSerie.LineStyle.Color = v_Source.LineStyle.Color;
                            v_NewSerie.Fill.Color = LightningChartLib.WinForms.Charting.ChartTools.CalcGradient(System.Drawing.Color.FromArgb(200, System.Drawing.Color.White), System.Drawing.Color.FromArgb(200, v_Source.LineStyle.Color), 50); //SetSeriesColor
                            v_NewSerie.Fill.GradientColor = LightningChartLib.WinForms.Charting.ChartTools.CalcGradient(System.Drawing.Color.FromArgb(200, System.Drawing.Color.Black), System.Drawing.Color.FromArgb(200, v_Source.LineStyle.Color), 50); //SetSeriesColor
                            v_NewSerie.BaseValue = v_Source.BaseValue;
                            v_NewSerie.AllowUserInteraction = false;

                            double width = System.Windows.Forms.Screen.FromControl(this).WorkingArea.Width;
                            if (v_Source.Points.Length < width)
                            {
                                v_NewSerie.AddValues((LightningChartLib.WinForms.Charting.AreaSeriesPoint[])v_Source.Points.Clone());
                            }
                            else
                            {
                                double[] _X = System.Linq.Enumerable.ToArray(System.Linq.Enumerable.Select(v_Source.Points, point => point.X));
                                double[] _Y = System.Linq.Enumerable.ToArray(System.Linq.Enumerable.Select(v_Source.Points, point => point.Y));
                                var count = (int)(v_Source.Points.Length / width);
                                if (count < 1) { count = 1; }

                                LightningChartLib.WinForms.Charting.AreaSeriesPoint[] points = new LightningChartLib.WinForms.Charting.AreaSeriesPoint[0];
                                Array.Resize(ref points, (int)(width * 2));
                                int count2 = v_Source.Points.Length;
                                var Step = -1;
                                for (int i = 0; i < count2; i += count)
                                {
                                    Step++;
                                    points[Step].X = _X[i];
                                    points[Step].Y = _Y[i];
                                }
                                Array.Resize(ref points, Step + 1);
                                v_NewSerie.AddValues(points);
                            }

                            v_NewSerie.Visible = Visible;
                            overviewChart.ViewXY.AreaSeries.Add(v_NewSerie);
                        }
                        break;
                    }
            }
        }

        private void SetBeforeRenderingHandler(bool enable)
        {
            if (!enable) { this.mainChart.BeforeRendering -= this.OnBeforeRendering; } else if (!this.beforeRenderingHooked) { this.mainChart.BeforeRendering += this.OnBeforeRendering; }
            this.beforeRenderingHooked = enable;
        }
        private void SetTitleClickHandler(bool enable)
        {
            if (!enable) { this.mainChart.Title.MouseClick -= this.OnMouseNoOp; } else if (!this.titleClickHooked) { this.mainChart.Title.MouseClick += this.OnMouseNoOp; }
            this.titleClickHooked = enable;
        }
        private void SetSizeChangedHandler(bool enable)
        {
            if (!enable) { this.mainChart.SizeChanged -= this.HandleSizeChanged; } else if (!this.isSplitPanelCollapsed) { this.mainChart.SizeChanged += this.HandleSizeChanged; }
            this.isSplitPanelCollapsed = enable;
        }
        private void SetZoomedHandler(bool enable)
        {
            if (!enable) { this.mainChart.ViewXY.Zoomed -= this.OnZoomed; } else if (!this.isOverviewVisible) { this.mainChart.ViewXY.Zoomed += this.OnZoomed; }
            this.isOverviewVisible = enable;
        }
        private void SetRangeChangedHandler(bool enable)
        {
            if (!enable) { this.mainChart.ViewXY.XAxes[0].RangeChanged -= this.OnXAxisRangeChanged2; } else if (!this.xRangeChangedHooked) { this.mainChart.ViewXY.XAxes[0].RangeChanged += this.OnXAxisRangeChanged2; }
            this.xRangeChangedHooked = enable;
        }
        private void SetMouseDownHandler(bool enable)
        {
            if (!enable) { this.mainChart.MouseDown -= this.OnChartMouseDownStartZoom; } else if (!this.chartMouseDownHooked) { this.mainChart.MouseDown += this.OnChartMouseDownStartZoom; }
            this.chartMouseDownHooked = enable;
        }
        private void SetMouseUpHandler(bool enable)
        {
            if (!enable) { this.mainChart.MouseUp -= this.OnChartMouseUpEndZoom; } else if (!this.isCursorFrozen) { this.mainChart.MouseUp += this.OnChartMouseUpEndZoom; }
            this.isCursorFrozen = enable;
        }
        private void SetMouseMoveHandler(bool enable)
        {
            if (!enable) { this.mainChart.MouseMove -= this.OnChartMouseMove; } else if (!this.isExpandedView) { this.mainChart.MouseMove += this.OnChartMouseMove; }
            this.isExpandedView = enable;
        }
        private void SetMouseWheelHandler(bool enable)
        {
            if (!enable) { this.mainChart.MouseWheel -= this.OnChartMouseWheel; } else if (!this.isTextDirty) { this.mainChart.MouseWheel += this.OnChartMouseWheel; }
            this.isTextDirty = enable;
        }
        private void SetMouseDoubleClickHandler(bool enable)
        {
            if (!enable) { this.mainChart.MouseDoubleClick -= this.OnChartMouseDown; } else if (!this.isGridFocused) { this.mainChart.MouseDoubleClick += this.OnChartMouseDown; }
            this.isGridFocused = enable;
        }
        private void SetPreviewKeyDownHandler(bool enable)
        {
            if (!enable) { this.mainChart.PreviewKeyDown -= this.OnPreviewKeyDownNavigate; } else if (!this.isSeriesHighlighted) { this.mainChart.PreviewKeyDown += this.OnPreviewKeyDownNavigate; }
            this.isSeriesHighlighted = enable;
        }
        private void SetCursorPositionHandler(bool enable)
        {
            if (!enable) { this.mainChart.ViewXY.LineSeriesCursors[0].PositionChanged -= this.OnTopChartPositionChanged; } else if (!this.cursorPositionHooked) { this.mainChart.ViewXY.LineSeriesCursors[0].PositionChanged += this.OnTopChartPositionChanged; }
            this.cursorPositionHooked = enable;
        }
        private void SetCursor0MouseDownHandler(bool enable)
        {
            if (!enable) { this.mainChart.ViewXY.LineSeriesCursors[0].MouseDown -= this.OnTopLeftCursorMouseDown; } else if (!this.cursor0MouseDownHooked) { this.mainChart.ViewXY.LineSeriesCursors[0].MouseDown += this.OnTopLeftCursorMouseDown; }
            this.cursor0MouseDownHooked = enable;
        }
        private void SetCursor0MouseUpHandler(bool enable)
        {
            if (!enable) { this.mainChart.ViewXY.LineSeriesCursors[0].MouseUp -= this.OnTopLeftCursorMouseUp; } else if (!this.cursor0MouseUpHooked) { this.mainChart.ViewXY.LineSeriesCursors[0].MouseUp += this.OnTopLeftCursorMouseUp; }
            this.cursor0MouseUpHooked = enable;
        }
        private void SetCursor1PositionHandler(bool enable)
        {
            if (!enable) { this.mainChart.ViewXY.LineSeriesCursors[1].PositionChanged -= this.OnBottomChartPositionChanged; } else if (!this.cursor1PositionHooked) { this.mainChart.ViewXY.LineSeriesCursors[1].PositionChanged += this.OnBottomChartPositionChanged; }
            this.cursor1PositionHooked = enable;
        }
        private void SetCursor1MouseDownHandler(bool enable)
        {
            if (!enable) { this.mainChart.ViewXY.LineSeriesCursors[1].MouseDown -= this.OnBottomLeftCursorMouseDown; } else if (!this.cursor1MouseDownHooked) { this.mainChart.ViewXY.LineSeriesCursors[1].MouseDown += this.OnBottomLeftCursorMouseDown; }
            this.cursor1MouseDownHooked = enable;
        }

    } // end: ELVENOChart
} // end: ZentaRio
