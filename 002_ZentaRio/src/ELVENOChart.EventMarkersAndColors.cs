/*
 * Sets up two marker symbols on the overview chart, moves and zooms the main chart's X range from
 * keys and mouse, and applies a white or black theme to both charts. Key and seek handlers only
 * pick a target center and hand it to CenterViewAt, which keeps the visible width, clamps the
 * window into the data extremes of one or two loaded strands, and writes the axis only when the
 * range really moved. The mouse zoom handlers record the range the chart has already set. Theme
 * code reads the "WhiteBackground" setting, where a missing entry counts as "True", and changes
 * both charts inside one pair of update brackets.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using LightningChartLib.WinForms.Charting.Views.ViewXY;
using LightningChartLib.WinForms.Charting.Axes;
using LightningChartLib.WinForms.Charting.SeriesXY;
using LightningChartLib.WinForms.Charting;
using LightningChartLib.WinForms.Charting.EventMarkers;
using ElneTix;
using ZentaRio.Properties;

namespace ZentaRio
{
    public partial class ELVENOChart : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Both markers share the same bitmap, size, tint and label style; the second is only
        /// rotated. Existing markers are cleared first, so calling this again rebuilds the same two
        /// instead of adding more.
        /// </summary>
        private void AddEventMarkers()
        {

            // Symbol size shared by both markers, so changing it here resizes the pair together.
            int Width1st = 14;
            int Height1st = 24;

            // Without this clear, a repeated call would append markers after the old ones and
            // leave them at positions other than 0 and 1.
            if (overviewChart.ViewXY.ChartEventMarkers.Count != 0)
            {
                overviewChart.ViewXY.ChartEventMarkers.Clear();
            }

            var EventMarker1 = new LightningChartLib.WinForms.Charting.EventMarkers.ChartEventMarker()
            {
                VerticalPosition = LightningChartLib.WinForms.Charting.ChartEventMarkerVerticalPosition.Auto

            };

            EventMarker1.Symbol.BitmapImage = Resources.bluebar24;

            EventMarker1.Symbol.BitmapAlphaLevel = 200;

            EventMarker1.Symbol.BitmapImageTintColor = Color.FromArgb(255, 150, 255, 150);

            EventMarker1.Highlight = Highlight.None;
            EventMarker1.Symbol.Shape = Shape.RightTriangle;

            EventMarker1.Symbol.Width = Width1st;
            EventMarker1.Symbol.Height = Height1st;
            EventMarker1.Offset.X = 0;

            EventMarker1.Label.Shadow.Style = TextShadowStyle.DropShadow;
            EventMarker1.Label.HorizontalAlign = AlignmentHorizontal.Right;

            overviewChart.ViewXY.ChartEventMarkers.Add(EventMarker1);

            // FirstMarkerIndex and SecondMarkerIndex (0 and 1) match the order in which the
            // markers are added to ChartEventMarkers. Changing the add order without changing
            // these would point the handlers at the wrong marker.
            FirstMarkerIndex = 0;

            // Event hookup follows the Add and the index assignment, so the marker already sits at
            // FirstMarkerIndex when the handlers are switched on.
            ToggleSelectedMarkerPositionChanged(true);

            ToggleSelectedMarkerMouseClick(true);



            var EventMarker2 = new LightningChartLib.WinForms.Charting.EventMarkers.ChartEventMarker()
            {

                VerticalPosition = LightningChartLib.WinForms.Charting.ChartEventMarkerVerticalPosition.Auto
            };

            EventMarker2.Symbol.BitmapImage = Resources.bluebar24;

            EventMarker2.Symbol.BitmapAlphaLevel = 200;

            EventMarker2.Symbol.BitmapImageTintColor = Color.FromArgb(255, 150, 255, 150);

            EventMarker2.Highlight = Highlight.None;
            EventMarker2.Symbol.Shape = Shape.RightTriangle;

            // Rotating the right triangle by 180 degrees makes the second marker face the opposite
            // way from the first; this is the only visual difference between them.
            EventMarker2.Symbol.Angle = 180;

            EventMarker2.Symbol.Width = Width1st;
            EventMarker2.Symbol.Height = Height1st;
            EventMarker2.Offset.X = 0;

            EventMarker2.Label.Shadow.Style = TextShadowStyle.DropShadow;
            EventMarker2.Label.HorizontalAlign = AlignmentHorizontal.Right;

            overviewChart.ViewXY.ChartEventMarkers.Add(EventMarker2);

            SecondMarkerIndex = 1;

            // Same order as for the first marker: add, set SecondMarkerIndex, then enable its
            // handlers.
            ToggleSecondMarkerPositionChanged(true);
            ToggleSecondMarkerMouseClick(true);


        }

        /// <summary>
        /// Passing true switches on the second cursor's position and click handlers and the chart
        /// resize handler.
        /// </summary>
        private void ApplyInitialState()
        {
            ToggleSecondCursorPositionChanged(true);
            ToggleSecondCursorMouseClick(true);
            ToggleChartResize(true);

        }

        /// <summary>
        /// Arrow keys pan by a quarter of the visible width and the up/plus and down/minus keys
        /// zoom around the current center; any other key does nothing.
        /// </summary>
        private void OnChartPreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {

            double Width;
            double MiddlePosition;

            switch (e.KeyCode)
            {
                case Keys.Right:
                    Width = mainChart.ViewXY.XAxes[0].Maximum - mainChart.ViewXY.XAxes[0].Minimum;
                    // Example: axis 10..30 gives Width 20 and a target of 10 + 10 + 5 = 25, so
                    // CenterViewAt shifts the window to 15..35 before clamping; Left gives 15 and
                    // a window of 5..25.
                    MiddlePosition = mainChart.ViewXY.XAxes[0].Minimum + (Width / 2) + (Width / 4);
                    CenterViewAt(MiddlePosition);
                    break;
                case Keys.Left:
                    Width = mainChart.ViewXY.XAxes[0].Maximum - mainChart.ViewXY.XAxes[0].Minimum;
                    MiddlePosition = mainChart.ViewXY.XAxes[0].Minimum + (Width / 2) - (Width / 4);
                    CenterViewAt(MiddlePosition);
                    break;
                    case Keys.Up:
                case Keys.Add:
                case Keys.Oemplus:
                                    // The midpoint of the current axis is the zoom anchor, so
                                    // zooming keeps the center in place; the second argument of
                                    // ZoomAroundX is 1 here and -1 for the zoom-out keys.
                                    MiddlePosition = (mainChart.ViewXY.XAxes[0].Maximum + mainChart.ViewXY.XAxes[0].Minimum) / 2;
                ZoomAroundX(MiddlePosition, 1);
                    break;
                case Keys.Down:
                case Keys.Subtract:
                case Keys.OemMinus:
                    MiddlePosition = (mainChart.ViewXY.XAxes[0].Maximum + mainChart.ViewXY.XAxes[0].Minimum) / 2;
                    ZoomAroundX(MiddlePosition, -1);
                    break;

            }

        }

        /// <summary>
        /// Turns the mouse X pixel on the overview chart into a value on the overview X axis and
        /// centers the main chart there, so the overview works as a navigator for the main view.
        /// </summary>
        private void OnMouseSeek(object sender, MouseEventArgs e)
        {
            int[] Points = new int[1];
            Points[0] =  e.Location.X;

            double[] PositionX;
            overviewChart.ViewXY.XAxes[0].CoordsToValues(Points, out PositionX, false);

            CenterViewAt(PositionX[0]);


        }


        /// <summary>
        /// Recenters the main X axis on MiddlePosition while keeping its width, inside a
        /// BeginChartUpdate/EndChartUpdate pair that is closed even when nothing changes.
        /// </summary>
        private void CenterViewAt(double MiddlePosition)
        {
            BeginChartUpdate();

            double MinExtremesStrands;
            double MaxExtremesStrands;

            // With two files loaded the limits are the union of both strands, for example minimums
            // 2 and 5 with maximums 100 and 80 give 2..100; otherwise only index 0 is used.
            if (LoadedFileCount == 2) //due strand
            {

                if (DataMinimums[0] < DataMinimums[1])
                {
                    MinExtremesStrands = DataMinimums[0];
                }
                else { MinExtremesStrands = DataMinimums[1]; }

                if (DataMaximums[0] > DataMaximums[1])
                {
                    MaxExtremesStrands = DataMaximums[0];
                }
                else { MaxExtremesStrands = DataMaximums[1]; }


            }
            else
            {
                MinExtremesStrands = DataMinimums[0];
                MaxExtremesStrands = DataMaximums[0];

            }



            double Width = mainChart.ViewXY.XAxes[0].Maximum - mainChart.ViewXY.XAxes[0].Minimum;

            // Example: width 20, center 5 and a data minimum of 0 give NewMin -5, which the first
            // clamp turns into a window of 0..20.
            double NewMin = MiddlePosition - (Width / 2);
            double NewMax = MiddlePosition + (Width / 2);;

            // extremes compensations

            if (NewMin < MinExtremesStrands)
            {
                NewMin = MinExtremesStrands;
                NewMax = MinExtremesStrands + Width;
            }

            // The maximum clamp runs after the minimum clamp, so when the window is wider than the
            // data range this one decides the result and NewMin ends up below the data minimum.
            if (NewMax > MaxExtremesStrands)
            {
                NewMax = MaxExtremesStrands;
                NewMin = MaxExtremesStrands - Width;
            }


            // The check uses the time tolerance from GetTolleranzaTempi; if both ends are within
            // it, the axis is left alone, nothing goes to ZoomHandler and NotifyRangeChanged is
            // not raised.
            if (!ProjectLibrary.DoubleAreEqual(NewMin, mainChart.ViewXY.XAxes[0].Minimum, TimeAndFrequencyStaticClass.GetTolleranzaTempi())
             || !ProjectLibrary.DoubleAreEqual(NewMax, mainChart.ViewXY.XAxes[0].Maximum, TimeAndFrequencyStaticClass.GetTolleranzaTempi()))
            {
                mainChart.ViewXY.XAxes[0].Minimum = NewMin;
                mainChart.ViewXY.XAxes[0].Maximum = NewMax;

                // The range is given to ZoomHandler first and listeners are notified only after
                // the axis holds its new limits.
                ZoomHandler.AddZoom(NewMin, NewMax);
                NotifyRangeChanged();
            }

            EndChartUpdate();
        }



        /// <summary>
        /// Runs after the chart has already applied its mouse zoom; it records the resulting range
        /// as is, with no tolerance check, so each call adds an entry even if the range did not
        /// change.
        /// </summary>
        private void OnZoomRangeMouse(object sender, MouseEventArgs e)
        {
            ZoomHandler.AddZoom(mainChart.ViewXY.XAxes[0].Minimum, mainChart.ViewXY.XAxes[0].Maximum);
            NotifyRangeChanged();
        }



        /// <summary>
        /// Same recording as OnZoomRangeMouse, for the mouse-up event.
        /// </summary>
        private void OnZoomRangeMouseUp(object sender, MouseEventArgs e)
        {

            ZoomHandler.AddZoom(mainChart.ViewXY.XAxes[0].Minimum, mainChart.ViewXY.XAxes[0].Maximum);
            NotifyRangeChanged();

        }




        /// <summary>
        /// Empty body; attaching it to an event makes that event have no effect.
        /// </summary>
        private void OnMouseNoOp(object sender, MouseEventArgs e)
        {
        }


        /// <summary>
        /// Both charts are bracketed by begin/end update calls so that the many colour changes are
        /// applied together.
        /// </summary>
        public void SetBackgroundColor()
        {

            BeginChartUpdate();

            BeginOverviewUpdate();

            (mainChart.ViewXY.GraphBackground).GradientFill = GradientFill.Solid;
            (overviewChart.ViewXY.GraphBackground).GradientFill = GradientFill.Solid;

            // Only the exact string "True" selects the white theme; any other stored value gives
            // the black one.
            if (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("WhiteBackground", "True").settingValue == "True")
            {

                chartSplitContainer.BackColor = Color.White;

                mainChart.Background.GradientFill = GradientFill.Solid;
                mainChart.Background.Color = Color.White;
                mainChart.Background.GradientColor = Color.White;


                overviewChart.Background.GradientFill = GradientFill.Solid;
                overviewChart.Background.Color = Color.White;
                overviewChart.Background.GradientColor = Color.White;


                mainChart.ViewXY.GraphBackground.Color = Color.White;
                mainChart.ViewXY.GraphBackground.GradientColor = Color.White;

                overviewChart.ViewXY.GraphBackground.Color = Color.White;
                overviewChart.ViewXY.GraphBackground.GradientColor = Color.White;

                XAxis.LabelsColor = Color.Black;

            }
            else
            {
                chartSplitContainer.BackColor = Color.Black;

                mainChart.Background.GradientFill = GradientFill.Solid;
                mainChart.Background.Color = Color.Black;
                mainChart.Background.GradientColor = Color.Black;


                overviewChart.Background.GradientFill = GradientFill.Solid;
                overviewChart.Background.Color = Color.Black;
                overviewChart.Background.GradientColor = Color.Black;


                mainChart.ViewXY.GraphBackground.Color = Color.Black;
                mainChart.ViewXY.GraphBackground.GradientColor = Color.Black;

                overviewChart.ViewXY.GraphBackground.Color = Color.Black;
                overviewChart.ViewXY.GraphBackground.GradientColor = Color.Black;

                XAxis.LabelsColor = Color.White;
            }

            // Primary and secondary cursors, and overview cursors A and B, take the colours of
            // series 0 and 1, while their track points follow the foreground colour.
            primaryCursor.LineStyle.Color = GetSeriesColor(0);
            primaryCursor.TrackPoint.Color1 = GetForegroundColor();
            primaryCursor.TrackPoint.Color2 = GetForegroundColor();
            secondaryCursor.LineStyle.Color = GetSeriesColor(1);
            secondaryCursor.TrackPoint.Color1 = GetForegroundColor();
            secondaryCursor.TrackPoint.Color2 = GetForegroundColor();
            OverviewCursorA.LineStyle.Color = GetSeriesColor(0);
            OverviewCursorA.TrackPoint.Color1 = GetForegroundColor();
            OverviewCursorA.TrackPoint.Color2 = GetForegroundColor();
            OverviewCursorB.LineStyle.Color = GetSeriesColor(1);
            OverviewCursorB.TrackPoint.Color1 = GetForegroundColor();
            OverviewCursorB.TrackPoint.Color2 = GetForegroundColor();

            // Starting at 2 leaves cursors at indexes 0 and 1 out of the loop; every later cursor
            // gets the generic cursor line colour.
            for (int i = 2; i < mainChart.ViewXY.LineSeriesCursors.Count; i++)
            {
                mainChart.ViewXY.LineSeriesCursors[i].LineStyle.Color = GetCursorLineColor();
            }

            for (int i = 2; i < overviewChart.ViewXY.LineSeriesCursors.Count; i++)
            {
                overviewChart.ViewXY.LineSeriesCursors[i].LineStyle.Color = GetCursorLineColor();
            }


            mainChart.ViewXY.XAxes[0].Title.Color = AxisTitleColor();
            mainChart.ViewXY.XAxes[0].LabelsColor = AxisTitleColor();
            mainChart.ViewXY.XAxes[0].Units.Color = AxisTitleColor();

            ApplyXAxisGridColor(mainChart.ViewXY.XAxes[0]);
            SetXAxisGridVisibility(mainChart.ViewXY.XAxes[0]);

            overviewChart.ViewXY.XAxes[0].Title.Color = AxisTitleColor();
            overviewChart.ViewXY.XAxes[0].LabelsColor = AxisTitleColor();
            overviewChart.ViewXY.XAxes[0].Units.Color = AxisTitleColor();

            ApplyXAxisGridColor(overviewChart.ViewXY.XAxes[0]);
            SetXAxisGridVisibility(overviewChart.ViewXY.XAxes[0]);

            // Works on a copy of the keys and skips series that are not managed.
            foreach (string MembroSerie in SeriesData.GetACopyOfPrivateDictionary().Keys)
            {
                if (SeriesData.GetManaged(MembroSerie))
                {
                    Color se = SeriesData.GetColor(MembroSerie);
                    int Index = GetAssignYAxisIndex(mainChart, MembroSerie);

                    if (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("WhiteBackground", "True").settingValue == "True")
                    {

                        // Only a series whose colour matches the new background, white on white or
                        // black on black, is recoloured to the opposite colour along with its Y
                        // axis line; other colours stay as they are.
                        if (se == Color.White)
                        {
                            SetLineColor(MembroSerie, Color.Black);
                            if (Index >= 0)
                                mainChart.ViewXY.YAxes[Index].AxisColor = Color.Black;
                        }

                    }
                    else
                    {
                        if (se == Color.Black)
                        {
                            SetLineColor(MembroSerie, Color.White);
                            if (Index >= 0)
                                mainChart.ViewXY.YAxes[Index].AxisColor = Color.White;
                        }
                    }


                    // A negative axis index means the series has no Y axis in mainChart, and all
                    // axis styling is skipped for it.
                    if (Index >= 0)
                    {
                        mainChart.ViewXY.YAxes[Index].Title.Color = AxisTitleColor();
                        mainChart.ViewXY.YAxes[Index].LabelsColor = AxisTitleColor();
                        mainChart.ViewXY.YAxes[Index].Units.Color = AxisTitleColor();

                        ApplyYAxisGridColor(mainChart.ViewXY.YAxes[Index]);
                        SetYAxisGridVisibility(mainChart.ViewXY.YAxes[Index]);
                    }
                }
            }

            EndChartUpdate();

            EndOverviewUpdate();
        }


        /// <summary>
        /// Black on the white background and white otherwise, read from the same setting as
        /// SetBackgroundColor.
        /// </summary>
        public Color AxisTitleColor()
        {
            if (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("WhiteBackground", "True").settingValue == "True") return Color.Black;
            else return Color.White;

        }


        /// <summary>
        /// Returns false when either formatted duration equals "00.", and true otherwise.
        /// </summary>
        public bool DateAxisAllowed(double durationPart0, double durationpart1)
        {
            bool TwentyFourHour = false;

            string Part0Result = ProjectLibrary.StringTimeFromSeconds(durationPart0, ref TwentyFourHour);
            string Part1Result = "";
            // The second duration is formatted only when there are two sides; otherwise
            // Part1Result stays empty and can never match "00.".
            if (GetSideCount() == 2)
            {
                Part1Result = ProjectLibrary.StringTimeFromSeconds(durationpart1, ref TwentyFourHour);
            }

            if (Part0Result == "00." || Part1Result == "00.")
            {
                return false;
            }


            return true;
        }
    }
}
