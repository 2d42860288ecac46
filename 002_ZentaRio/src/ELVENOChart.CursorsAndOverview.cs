/*
 * Drives the two chart cursors and the overview chart of ELVENOChart. NudgeCursorToNextSample
 * steps a cursor over a sorted, de-duplicated cache of visible sample X values built in
 * FindNearestSampleX, then moves the mouse pointer onto the cursor's new pixel. Clicks and other
 * callers go through AdjustCursorPositionOnActuallyUsedX, which snaps a cursor to the nearest
 * solved series sample and mirrors it onto OverviewCursorA or OverviewCursorB. Wheel zooms and
 * library zoom events change the main chart's first X axis and record each range in ZoomHandler
 * before NotifyRangeChanged. CreateOverviewChart builds the overview chart and then calls the
 * axis, band and cursor setup in a fixed order.
 */
namespace ZentaRio
{
    public partial class ELVENOChart : System.Windows.Forms.UserControl
    {
        // Moves the active cursor by the given number of samples and moves the mouse pointer along with it.
        private void NudgeCursorToNextSample(int step)
        {
            // Nothing happens when no series is loaded, and an activeCursorIndex other than 0 or 1
            // is ignored.
            if (SeriesData.Count() > 0)
            {
                if (activeCursorIndex == 0)
                {
                    // The pointer's current Y is saved, so only its X follows the cursor.
                    System.Drawing.Point mousePosition = System.Windows.Forms.Cursor.Position;
                    double startX = primaryCursor.ValueAtXAxis;
                    double newX;
                    // The step is repeated and doubled each time while the cursor is still within
                    // the time tolerance of where it started. For example, a step of 1 that lands
                    // on a sample within tolerance of startX becomes 2, then 4.
                    do
                    {
                        // On failure newX holds the cursor's unchanged X, so the loop ends and the
                        // pointer is still moved onto the current cursor below.
                        if (!FindNearestSampleX(primaryCursor.ValueAtXAxis, step, out newX))
                        {
                            break;
                        }
                        primaryCursor.ValueAtXAxis = newX;
                        step *= 2;
                    } while (ProjectLibrary.DoubleAreEqual(primaryCursor.ValueAtXAxis, startX, ElneTix.TimeAndFrequencyStaticClass.GetTolleranzaTempi()));
                    // Converts the new X to a client pixel on the main chart's first X axis, then
                    // ClientToScreen turns it into screen coordinates. Only that X is used,
                    // because Y is replaced by the saved pointer Y.
                    float[] coords = ((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)mainChart.ViewXY.XAxes)[0].ValuesToCoords(new double[] { newX }, false);
                    ZentaRio.Interop.CursorInterop.ScreenPoint point = new ZentaRio.Interop.CursorInterop.ScreenPoint()
                    {
                        X = (int)coords[0],
                        Y = 0
                    };
                    ZentaRio.Interop.CursorInterop.ClientToScreen(mainChart.Handle, ref point);
                    System.Windows.Forms.Cursor.Position = new System.Drawing.Point(point.X, mousePosition.Y);
                }
                else if (activeCursorIndex == 1)
                {
                    // Same sequence as for the primary cursor, acting on secondaryCursor.
                    System.Drawing.Point mousePosition = System.Windows.Forms.Cursor.Position;
                    double startX = secondaryCursor.ValueAtXAxis;
                    double newX;
                    do
                    {
                        if (!FindNearestSampleX(secondaryCursor.ValueAtXAxis, step, out newX))
                        {
                            break;
                        }
                        secondaryCursor.ValueAtXAxis = newX;
                        step *= 2;
                    } while (ProjectLibrary.DoubleAreEqual(secondaryCursor.ValueAtXAxis, startX, ElneTix.TimeAndFrequencyStaticClass.GetTolleranzaTempi()));
                    float[] coords = ((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)mainChart.ViewXY.XAxes)[0].ValuesToCoords(new double[] { newX }, false);
                    ZentaRio.Interop.CursorInterop.ScreenPoint point = new ZentaRio.Interop.CursorInterop.ScreenPoint()
                    {
                        X = (int)coords[0],
                        Y = 0
                    };
                    ZentaRio.Interop.CursorInterop.ClientToScreen(mainChart.Handle, ref point);
                    System.Windows.Forms.Cursor.Position = new System.Drawing.Point(point.X, mousePosition.Y);
                }
            }
        }

        // Finds the visible sample X nearest to the given value and steps the given number of samples away from it.
        private bool FindNearestSampleX(double givenX, int offset, out double result)
        {
            // result defaults to givenX, so every false return hands the caller back its own
            // value.
            result = givenX;
            // The buffer is built only while it is empty, so later calls reuse the X values
            // gathered then. The HashSet merges X values shared by several series, and the sort
            // gives the ascending order that the index search below relies on.
            if (XValuesBuffer.Length == 0)
            {
                System.Collections.Generic.HashSet<double> xValues = new System.Collections.Generic.HashSet<double>();
                foreach (string guid in SeriesData.GetACopyOfPrivateDictionary().Keys)
                {
                    if (SeriesData.GetSeriesVisible(guid))
                    {
                        foreach (double x in GetChartXValuesFromGUID(mainChart, guid))
                        {
                            xValues.Add(x);
                        }
                    }
                }
                XValuesBuffer = System.Linq.Enumerable.ToArray(xValues);
                System.Array.Sort(XValuesBuffer);
            }
            // Still empty here means no visible series supplied any X value.
            if (XValuesBuffer.Length == 0)
            {
                return false;
            }
            // Estimates a starting index by assuming samples are spread evenly over the range. For
            // example, buffer {0,1,2,3,4} with givenX 2.6 gives 2.6 / 4 * 5 = 3.25, cast to 3. The
            // clamps keep estimates from values outside the range inside the array.
            double range = XValuesBuffer[XValuesBuffer.Length - 1] - XValuesBuffer[0];
            int index = (int)((givenX - XValuesBuffer[0]) / range * (double)XValuesBuffer.Length);
            if (index < 0)
            {
                index = 0;
            }
            if (index > XValuesBuffer.Length - 1)
            {
                index = XValuesBuffer.Length - 1;
            }
            // The two walks correct the estimate. The first moves down past values above givenX;
            // the second moves up to the first value not below givenX, or stops at the last
            // element. In the example, index 3 (value 3) drops to 2 and climbs back to 3.
            while (XValuesBuffer[index] > givenX)
            {
                if (index == 0)
                {
                    break;
                }
                index--;
            }
            while (XValuesBuffer[index] < givenX)
            {
                if (index == XValuesBuffer.Length - 1)
                {
                    break;
                }
                index++;
            }
            if (index < 0)
            {
                index = 0;
            }
            if (index > XValuesBuffer.Length - 1)
            {
                index = XValuesBuffer.Length - 1;
            }
            // Distances are taken to up to two samples on each side. Neighbours that fall off the
            // array keep double.MaxValue, so they never win the strict comparisons below.
            double bestDistance = System.Math.Abs(XValuesBuffer[index] - givenX);
            double previousDistance = 1.7976931348623157E+308;
            if (index > 0)
            {
                previousDistance = System.Math.Abs(XValuesBuffer[index - 1] - givenX);
            }
            double secondPreviousDistance = 1.7976931348623157E+308;
            if (index > 1)
            {
                secondPreviousDistance = System.Math.Abs(XValuesBuffer[index - 2] - givenX);
            }
            double nextDistance = 1.7976931348623157E+308;
            if (index + 1 < XValuesBuffer.Length)
            {
                nextDistance = System.Math.Abs(XValuesBuffer[index + 1] - givenX);
            }
            double secondNextDistance = 1.7976931348623157E+308;
            if (index + 2 < XValuesBuffer.Length)
            {
                secondNextDistance = System.Math.Abs(XValuesBuffer[index + 2] - givenX);
            }
            // In the example, value 3 is 0.4 away and value 2 is 0.6 away, so index 3 stays best.
            int bestIndex = index;
            if (previousDistance < bestDistance)
            {
                bestDistance = previousDistance;
                bestIndex = index - 1;
            }
            if (secondPreviousDistance < bestDistance)
            {
                bestDistance = secondPreviousDistance;
                bestIndex = index - 2;
            }
            if (nextDistance < bestDistance)
            {
                bestDistance = nextDistance;
                bestIndex = index + 1;
            }
            if (secondNextDistance < bestDistance)
            {
                bestDistance = secondNextDistance;
                bestIndex = index + 1;
            }
            // The offset is applied only if the target index stays inside the buffer. For example,
            // best index 3 plus offset 1 gives index 4 and result 4, while offset 2 would reach 5
            // and return false. Only a successful step calls ScrollAxisToInclude.
            if (bestIndex + offset >= 0 && bestIndex + offset <= XValuesBuffer.Length - 1)
            {
                bestIndex += offset;
                if (bestIndex >= XValuesBuffer.Length)
                {
                    bestIndex = XValuesBuffer.Length - 1;
                }
                if (bestIndex < 0)
                {
                    bestIndex = 0;
                }
                result = XValuesBuffer[bestIndex];
                ScrollAxisToInclude(result);
                return true;
            }
            result = givenX;
            return false;
        }

        // Moves the active cursor to the clicked position unless playback is running.
        private void OnChartMouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // Clicks are ignored while PlayTask is set.
            if (!PlayTask)
            {
                MoveActiveCursorToPixel(e.Location.X);
            }
        }

        // Moves the active cursor to the sample nearest to the given pixel.
        private void MoveActiveCursorToPixel(int pixelX)
        {
            // Converts the click pixel to an X value on the main chart's first X axis. Boundaries
            // are passed as unchecked, so this path never clears PlayTask and snaps any clicked X.
            double[] values;
            ((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)mainChart.ViewXY.XAxes)[0].CoordsToValues(new int[] { pixelX }, out values, false);
            AdjustCursorPositionOnActuallyUsedX(activeCursorIndex, values[0], false);
        }

        // Gets cursor X values for the global view.
        public double GetCursorOnViewX(int CursorIndex)
        {
            // Any index other than 0 or 1 yields 0.0.
            if (CursorIndex == 0)
            {
                return primaryCursor.ValueAtXAxis;
            }
            if (CursorIndex != 1)
            {
                return 0.0;
            }
            return secondaryCursor.ValueAtXAxis;
        }

        // Adjusts both cursors only on the X position dimension to the closest allowed value.
        public void AdjustCursorsPositionOnActuallyUsedX(bool checkBoundaries)
        {
            // Each cursor is re-snapped starting from its own current X.
            AdjustCursorPositionOnActuallyUsedX(0, primaryCursor.ValueAtXAxis, checkBoundaries);
            AdjustCursorPositionOnActuallyUsedX(1, secondaryCursor.ValueAtXAxis, checkBoundaries);
        }

        // Adjusts the cursor only on the X position dimension to the closest allowed value.
        public void AdjustCursorPositionOnActuallyUsedX(int cursorIndex, double givenX, bool checkBoundaries)
        {
            double minimumX;
            double maximumX;
            // With two loaded files the allowed range is the union of both; for example, [0, 10]
            // and [5, 20] give [0, 20]. Otherwise only the first file's range is used.
            if (LoadedFileCount == 2)
            {
                if (DataMinimums[0] < DataMinimums[1])
                {
                    minimumX = DataMinimums[0];
                }
                else
                {
                    minimumX = DataMinimums[1];
                }
                if (DataMaximums[0] > DataMaximums[1])
                {
                    maximumX = DataMaximums[0];
                }
                else
                {
                    maximumX = DataMaximums[1];
                }
            }
            else
            {
                minimumX = DataMinimums[0];
                maximumX = DataMaximums[0];
            }
            // With checkBoundaries set, an out-of-range X stops playback and refreshes the display
            // instead of moving the cursor.
            if (checkBoundaries && (givenX < minimumX || givenX > maximumX))
            {
                PlayTask = false;
                OnDisplayUpdated();
            }
            else if (cursorIndex >= 0)
            {
                // currentX is the cursor's present position during playback and stays 0.0
                // otherwise, where it is not read.
                double currentX = 0.0;
                if (PlayTask)
                {
                    if (cursorIndex != 0)
                    {
                        if (cursorIndex == 1)
                        {
                            currentX = secondaryCursor.ValueAtXAxis;
                        }
                    }
                    else
                    {
                        currentX = primaryCursor.ValueAtXAxis;
                    }
                }
                // bestX starts at givenX, but a cursor is assigned only when at least one visible
                // series solved successfully.
                double bestX = givenX;
                double bestDistance = double.PositiveInfinity;
                bool found = false;
                foreach (string guid in SeriesData.GetACopyOfPrivateDictionary().Keys)
                {
                    if (SeriesData.GetSeriesVisible(guid))
                    {
                        // For each visible series whose Y can be solved at givenX, the nearest
                        // data point is looked up using the middle of the solved Y span as its Y.
                        // That point's X becomes the candidate.
                        LightningChartLib.WinForms.Charting.LineSeriesValueSolveResult result = SolveYValueAtX(guid, givenX);
                        if (result.SolveStatus == LightningChartLib.WinForms.Charting.LineSeriesSolveStatus.OK)
                        {
                            double sampleX;
                            SolveNearestDataPoint(guid, givenX, (result.YMax + result.YMin) / 2.0, out sampleX, out var _, out var _);
                            if (PlayTask)
                            {
                                // During playback the move is abandoned as soon as any series'
                                // nearest sample is not ahead of the current cursor by more than
                                // the time tolerance. The cursor therefore advances only when
                                // every solved series has a sample beyond it.
                                if (GallaNor.MathModule.UguaglianzaTollerante(sampleX, currentX, ElneTix.TimeAndFrequencyStaticClass.GetTolleranzaTempi()))
                                {
                                    return;
                                }
                                if (sampleX <= currentX)
                                {
                                    return;
                                }
                                found = true;
                                // Among the candidates, the one closest to givenX wins. For
                                // example, givenX 5.03 with samples 5.00 and 5.05 picks 5.05 (0.02
                                // versus 0.03). A tie keeps the earlier series.
                                if (!(System.Math.Abs(sampleX - givenX) < bestDistance))
                                {
                                    continue;
                                }
                                bestX = sampleX;
                                bestDistance = System.Math.Abs(sampleX - givenX);
                            }
                            else
                            {
                                found = true;
                                if (System.Math.Abs(sampleX - givenX) < bestDistance)
                                {
                                    bestX = sampleX;
                                    bestDistance = System.Math.Abs(sampleX - givenX);
                                }
                            }
                        }
                    }
                }
                // The main cursor and its overview counterpart get the same X, which keeps the two
                // charts aligned. For an index above 1 nothing is assigned.
                if (found)
                {
                    if (cursorIndex != 0)
                    {
                        if (cursorIndex != 1)
                        {
                            return;
                        }
                        secondaryCursor.ValueAtXAxis = bestX;
                        OverviewCursorB.ValueAtXAxis = bestX;
                    }
                    else
                    {
                        primaryCursor.ValueAtXAxis = bestX;
                        OverviewCursorA.ValueAtXAxis = bestX;
                    }
                }
            }
        }

        // Zooms the main chart in or out around the active cursor on mouse wheel.
        private void OnChartMouseWheel(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // With any activeCursorIndex value other than 0 or 1, the zoom centres on 0.
            double givenPosition = 0.0;
            if (activeCursorIndex == 0)
            {
                givenPosition = primaryCursor.ValueAtXAxis;
            }
            else if (activeCursorIndex == 1)
            {
                givenPosition = secondaryCursor.ValueAtXAxis;
            }
            // A positive wheel delta zooms in and a negative one zooms out; zero changes nothing.
            ZoomAroundX(givenPosition, e.Delta);
        }


        // Performs a zoom in or out of the views.
        private void ZoomAroundX(double centerX, int delta)
        {
            // Both update brackets opened here are closed in reverse order at the end, on every
            // path through the method.
            BeginChartUpdate();
            BeginOverviewUpdate();
            double minimumX;
            double maximumX;
            // Uses the same union of loaded file ranges as AdjustCursorPositionOnActuallyUsedX.
            if (LoadedFileCount == 2)
            {
                if (DataMinimums[0] < DataMinimums[1])
                {
                    minimumX = DataMinimums[0];
                }
                else
                {
                    minimumX = DataMinimums[1];
                }
                if (DataMaximums[0] > DataMaximums[1])
                {
                    maximumX = DataMaximums[0];
                }
                else
                {
                    maximumX = DataMaximums[1];
                }
            }
            else
            {
                minimumX = DataMinimums[0];
                maximumX = DataMaximums[0];
            }
            // Zooming out widens the current axis span by 1.5 around centerX. For example, axis
            // 0..12 with centerX 4 gives span 18 and 4 ± 9, that is -5..13. The new range is not
            // clamped to the data bounds.
            if (delta < 0)
            {
                double zoomFactor = 1.5;
                double newRange = (((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)mainChart.ViewXY.XAxes)[0]).Maximum - ((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)mainChart.ViewXY.XAxes)[0]).Minimum) * zoomFactor;
                double newMinimum = centerX - newRange / 2.0;
                double newMaximum = centerX + newRange / 2.0;
                // When the widened range matches the data bounds within tolerance, the full view
                // is restored instead. Otherwise the axis changes only if either end differs from
                // the current one, so a zoom that changes nothing adds no ZoomHandler entry.
                if (ProjectLibrary.DoubleAreEqual(newMinimum, minimumX, ElneTix.TimeAndFrequencyStaticClass.GetTolleranzaTempi()) && ProjectLibrary.DoubleAreEqual(newMaximum, maximumX, ElneTix.TimeAndFrequencyStaticClass.GetTolleranzaTempi()))
                {
                    ResetFullView(LoadedFileCount == 2);
                }
                else if (!ProjectLibrary.DoubleAreEqual(newMinimum, ((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)mainChart.ViewXY.XAxes)[0]).Minimum, ElneTix.TimeAndFrequencyStaticClass.GetTolleranzaTempi()) || !ProjectLibrary.DoubleAreEqual(newMaximum, ((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)mainChart.ViewXY.XAxes)[0]).Maximum, ElneTix.TimeAndFrequencyStaticClass.GetTolleranzaTempi()))
                {
                    ((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)mainChart.ViewXY.XAxes)[0]).Minimum = newMinimum;
                    ((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)mainChart.ViewXY.XAxes)[0]).Maximum = newMaximum;
                    // Each applied range is pushed to ZoomHandler and followed by
                    // NotifyRangeChanged, as OnZoomed does.
                    ZoomHandler.AddZoom(((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)mainChart.ViewXY.XAxes)[0]).Minimum, ((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)mainChart.ViewXY.XAxes)[0]).Maximum);
                    NotifyRangeChanged();
                }
            }
            else if (delta > 0)
            {
                double zoomFactor = 1.5;
                // Zooming in divides the span by 1.5; for example, 0..12 around 4 gives span 8 and
                // 0..8.
                double newRange = (((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)mainChart.ViewXY.XAxes)[0]).Maximum - ((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)mainChart.ViewXY.XAxes)[0]).Minimum) / zoomFactor;
                // Spans no wider than four times the time tolerance are refused, which bounds how
                // far the view can be magnified.
                if (newRange > ElneTix.TimeAndFrequencyStaticClass.GetTolleranzaTempi() * 4.0)
                {
                    double newMinimum = centerX - newRange / 2.0;
                    double newMaximum = centerX + newRange / 2.0;
                    ((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)mainChart.ViewXY.XAxes)[0]).Minimum = newMinimum;
                    ((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)mainChart.ViewXY.XAxes)[0]).Maximum = newMaximum;
                    ZoomHandler.AddZoom(((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)mainChart.ViewXY.XAxes)[0]).Minimum, ((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)mainChart.ViewXY.XAxes)[0]).Maximum);
                    NotifyRangeChanged();
                }
            }
            EndOverviewUpdate();
            EndChartUpdate();
        }

        // Records the new range after the global view has been zoomed.
        private void OnZoomed(object sender, LightningChartLib.WinForms.Charting.Views.ViewXY.ZoomedXYEventArgs e)
        {
            // Reads the axis range when this event fires, so zooms done through the chart's own
            // interaction land in ZoomHandler just as wheel zooms do.
            ZoomHandler.AddZoom(((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)mainChart.ViewXY.XAxes)[0]).Minimum, ((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)mainChart.ViewXY.XAxes)[0]).Maximum);
            NotifyRangeChanged();
        }

        // Sets up the overview chart options, styles and inits.
        private void CreateOverviewChart()
        {
            // The overview chart starts hidden, with its font size divided by fontScale from the
            // screen-based size.
            overviewChart = new LightningChartLib.WinForms.Charting.LightningChart
            {
                Visible = false,
                Font = new System.Drawing.Font(Font.FontFamily, (float)GallaNor.FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier) / fontScale, System.Drawing.FontStyle.Regular)
            };
            // All setup below sits between BeginOverviewUpdate and the closing EndOverviewUpdate.
            BeginOverviewUpdate();
            ((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.SeriesXY.SampleDataSeries>)overviewChart.ViewXY.SampleDataSeries).Clear();
            ((System.Windows.Forms.Control)overviewChart).Parent = chartSplitContainer.Panel2;
            ((System.Windows.Forms.Control)overviewChart).Dock = System.Windows.Forms.DockStyle.Fill;
            ((System.Windows.Forms.Control)overviewChart).Name = "Overview";
            ((LightningChartLib.WinForms.Charting.Titles.TitleBase)overviewChart.Title).Text = "";
            ((LightningChartLib.WinForms.Charting.Views.LegendBoxBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Views.ViewXY.LegendBoxXY>)overviewChart.ViewXY.LegendBoxes)[0]).Visible = false;
            // Old series data and event markers are kept rather than dropped.
            overviewChart.ViewXY.DropOldEventMarkers = false;
            overviewChart.ViewXY.DropOldSeriesData = false;
            overviewChart.ViewXY.AxisLayout.AutoAdjustMargins = false;
            // Margins are set by hand with a 15-pixel right margin. Padding is a struct, so it is
            // copied, edited and assigned back.
            System.Windows.Forms.Padding margins = ((LightningChartLib.WinForms.Charting.Views.ViewBase)overviewChart.ViewXY).Margins;
            margins.Right = 15;
            ((LightningChartLib.WinForms.Charting.Views.ViewBase)overviewChart.ViewXY).Margins = margins;
            ((LightningChartLib.WinForms.Charting.Views.ZoomPanOptionsBase)overviewChart.ViewXY.ZoomPanOptions).DevicePrimaryButtonAction = LightningChartLib.WinForms.Charting.UserInteractiveDeviceButtonAction.None;
            ((LightningChartLib.WinForms.Charting.Views.ZoomPanOptionsBase)overviewChart.ViewXY.ZoomPanOptions).DeviceSecondaryButtonAction = LightningChartLib.WinForms.Charting.UserInteractiveDeviceButtonAction.None;
            // With both mouse button actions set to None and wheel zooming off, the overview is
            // not zoomed through those inputs. RightToLeftZoomAction is still set to ZoomOut.
            overviewChart.ViewXY.ZoomPanOptions.RightToLeftZoomAction = LightningChartLib.WinForms.Charting.RightToLeftZoomActionXY.ZoomOut;
            overviewChart.ViewXY.ZoomPanOptions.WheelZooming = LightningChartLib.WinForms.Charting.WheelZooming.Off;
            overviewChart.ViewXY.AxisLayout.YAxisAutoPlacement = LightningChartLib.WinForms.Charting.YAxisAutoPlacement.AllLeft;
            // The X axis is configured before the band and cursors, and CreateCursors attaches its
            // cursors to XAxes[0]. Y axes are cleared and then spaced by
            // SetDistanceBetweenEachYAxes.
            ConfigureOverviewXAxis();
            ((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisY>)overviewChart.ViewXY.YAxes).Clear();
            SetDistanceBetweenEachYAxes(overviewChart, false);
            CreateOverviewBand();
            AddEventMarkers();
            CreateCursors();
            overviewChart.RenderOptions.AntiAliasLevel = 0u;
            overviewChart.RenderOptions.LineAAType2D = LightningChartLib.WinForms.Charting.LineAntiAliasingType.Off;
            // The tooltip font uses a fixed family and the screen-based size, without the
            // fontScale division used for the chart fonts.
            helpTooltip.DefaultFont = new System.Drawing.Font("Microsoft Sans Serif", (float)GallaNor.FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier), System.Drawing.FontStyle.Regular);
            helpTooltip.SetSuperTooltip(overviewChart, new DevComponents.DotNetBar.SuperTooltipInfo("", "", ElneTix.LanguageAndUIStaticClass.Tooltip_tr("Navigator3"), null, null, DevComponents.DotNetBar.eTooltipColor.Yellow));
            ConfigureOverviewMargins();
            ToggleChartDoubleClick(true);
            ToggleChartPreviewKeyDown(true);
            EndOverviewUpdate();
        }

        // Prepares the overview chart X axis.
        private void ConfigureOverviewXAxis()
        {
            ((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)overviewChart.ViewXY.XAxes)[0].ScrollMode = LightningChartLib.WinForms.Charting.XAxisScrollMode.None;
            ((LightningChartLib.WinForms.Charting.Titles.TitleBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)overviewChart.ViewXY.XAxes)[0].Title).Text = "";
            ((LightningChartLib.WinForms.Charting.Titles.TitleBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)overviewChart.ViewXY.XAxes)[0].Title).Visible = false;
            ((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)overviewChart.ViewXY.XAxes)[0]).LabelsFont = new System.Drawing.Font(Font.FontFamily, (float)GallaNor.FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier) / fontScale, System.Drawing.FontStyle.Regular);
            // The comparison is ordinal and case-sensitive, so only the exact value "True" selects
            // a DateTime axis. That branch returns before the oscilloscope label setting.
            if (string.Equals(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("DateAxis", false).settingValue, bool.TrueString))
            {
                ((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)overviewChart.ViewXY.XAxes)[0]).ValueType = LightningChartLib.WinForms.Charting.AxisValueType.DateTime;
                return;
            }
            ((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)overviewChart.ViewXY.XAxes)[0]).ValueType = LightningChartLib.WinForms.Charting.AxisValueType.Number;
            if (chartControlMode == ELVENOChart.ChartMode.OSCILLOSCOPEMODE)
            {
                ((LightningChartLib.WinForms.Charting.Axes.AxisBase)((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)overviewChart.ViewXY.XAxes)[0]).AutoFormatLabels = true;
            }
        }

        // Prepares the overview chart cursors.
        private void CreateCursors()
        {
            ((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Views.ViewXY.LineSeriesCursor>)overviewChart.ViewXY.LineSeriesCursors).Clear();
            // The overview cursors start hidden. OverviewCursorA follows primaryCursor and
            // OverviewCursorB follows secondaryCursor.
            this.OverviewCursorA = new LightningChartLib.WinForms.Charting.Views.ViewXY.LineSeriesCursor(overviewChart.ViewXY, ((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)overviewChart.ViewXY.XAxes)[0])
            {
                Visible = false
            };
            ((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Views.ViewXY.LineSeriesCursor>)overviewChart.ViewXY.LineSeriesCursors).Add(this.OverviewCursorA);
            // These handler toggles run after OverviewCursorA is in the cursor list and before
            // OverviewCursorB exists.
            ToggleFirstCursorPositionChanged(true);
            ToggleFirstCursorMouseClick(true);
            // Each cursor takes the colour of series 0 or 1, and its track point uses the
            // foreground colour.
            this.OverviewCursorA.LineStyle.Color = GetSeriesColor(0);
            ((LightningChartLib.WinForms.Charting.PointShapeStyleBase<LightningChartLib.WinForms.Charting.Shape>)this.OverviewCursorA.TrackPoint).Color1 = GetForegroundColor();
            ((LightningChartLib.WinForms.Charting.PointShapeStyleBase<LightningChartLib.WinForms.Charting.Shape>)this.OverviewCursorA.TrackPoint).Color2 = GetForegroundColor();
            // SnapToPoints copies isLayoutSuspended's value at creation and is not updated here
            // afterwards.
            this.OverviewCursorA.SnapToPoints = isLayoutSuspended;
            this.OverviewCursorB = new LightningChartLib.WinForms.Charting.Views.ViewXY.LineSeriesCursor(overviewChart.ViewXY, ((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Axes.AxisX>)overviewChart.ViewXY.XAxes)[0])
            {
                Visible = false
            };
            ((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.Views.ViewXY.LineSeriesCursor>)overviewChart.ViewXY.LineSeriesCursors).Add(this.OverviewCursorB);
            this.OverviewCursorB.LineStyle.Color = GetSeriesColor(1);
            ((LightningChartLib.WinForms.Charting.PointShapeStyleBase<LightningChartLib.WinForms.Charting.Shape>)this.OverviewCursorB.TrackPoint).Color1 = GetForegroundColor();
            ((LightningChartLib.WinForms.Charting.PointShapeStyleBase<LightningChartLib.WinForms.Charting.Shape>)this.OverviewCursorB.TrackPoint).Color2 = GetForegroundColor();
            this.OverviewCursorB.SnapToPoints = isLayoutSuspended;
        }

        // Adds the highlighted band that marks the visible range on the overview chart.
        private void CreateOverviewBand()
        {
            LightningChartLib.WinForms.Charting.SeriesXY.Band band = new LightningChartLib.WinForms.Charting.SeriesXY.Band();
            // The fill is green with alpha 130 of 255, and the gradient colour is the same, so the
            // band is uniformly semi-transparent.
            band.Fill.Color = System.Drawing.Color.FromArgb(130, 0, 255, 0);
            band.Fill.GradientColor = System.Drawing.Color.FromArgb(130, 0, 255, 0);
            ((LightningChartLib.WinForms.Charting.UserInteractiveObjectInt)band).Tag = -10;
            ((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.SeriesXY.Band>)overviewChart.ViewXY.Bands).Clear();
            ((System.Collections.Generic.List<LightningChartLib.WinForms.Charting.SeriesXY.Band>)overviewChart.ViewXY.Bands).Add(band);
            // Bands are cleared before adding, so this is the only band, and its handlers are
            // toggled once it is in the list.
            ToggleFirstBandValuesChanged(true);
            ToggleFirstBandMouseClick(true);
        }
    }
}
