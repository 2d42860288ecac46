/*
 * Builds the main LightningChart inside this user control and reacts to user input on it.
 * CreateMainChart runs the setup in one update batch: it configures margins, zoom and panning
 * options, the X axes, equal-height Y-axis segments, two hidden line cursors, a cursor-value
 * annotation and draggable divider lines between segments, then subscribes the chart's event
 * handlers, which the two Unsubscribe methods detach again. At render time, axis labels are hidden
 * when the chart is too narrow for them and restored once it is wide enough. A right-button drag
 * pans the X range and records the result with ZoomHandler, and the left and right arrow keys
 * nudge the cursor between samples.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using LightningChartLib.WinForms.Charting;
using LightningChartLib.WinForms.Charting.SeriesXY;
using LightningChartLib.WinForms.Charting.Views.ViewXY;
using LightningChartLib.WinForms.Charting.Annotations;
using LightningChartLib.WinForms.Charting.Axes;
using ElneTix;

namespace ZentaRio
{
    public partial class ELVENOChart : System.Windows.Forms.UserControl
    {
        void CreateMainChart()
        {

            // The chart starts hidden. Its font size is the screen-based custom size divided by
            // fontScale, and the same formula is used again for the X-axis labels.
            this.mainChart = new LightningChartLib.WinForms.Charting.LightningChart()
            {
                Visible = false,
                Font = new Font(this.Font.FontFamily, GallaNor.FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier) / this.fontScale, FontStyle.Regular),
            };
            
            // Everything up to EndChartUpdate at the end of this method is applied as one batch,
            // so the chart is not redrawn after each property change.
            this.BeginChartUpdate();
            
            //Clear series generated on run-time by LightningChart
            this.mainChart.ViewXY.SampleDataSeries.Clear();
                       
            // The chart fills the first panel of the split container, and any later size change of
            // that panel reaches HandleSizeChanged through SetSizeChangedHandler.
            this.mainChart.Parent = this.chartSplitContainer.Panel1;
            this.mainChart.Dock = DockStyle.Fill;
            this.mainChart.Name = "Main";
          
            // The built-in title is left empty.
            this.mainChart.Title.Text ="";
                       
            //Disable LC default series legend
            this.mainChart.ViewXY.LegendBoxes[0].Visible = false;

            // With dropping turned off, older markers and samples are kept rather than discarded
            // as new data arrives.
            this.mainChart.ViewXY.DropOldEventMarkers = false;
            this.mainChart.ViewXY.DropOldSeriesData = false;


            // Automatic margins are turned off so the fixed right and bottom margins below stay as
            // set. Padding is a struct, so the margins are copied, changed and then assigned back
            // to take effect.
            this.mainChart.ViewXY.AxisLayout.AutoAdjustMargins = false;
            Padding margins = this.mainChart.ViewXY.Margins;
            margins.Right = 15;
            margins.Bottom = 70;
            this.mainChart.ViewXY.Margins = margins;

            //Enable Zooming Option for side view
            this.mainChart.ViewXY.ZoomPanOptions.RectangleZoomMode = RectangleZoomMode.AllDirections;
            // Primary-button drag draws a zoom rectangle in any direction, while the secondary
            // button, right-to-left drag and the wheel are set to no action or their default. The
            // right button is used instead for the custom pan in OnChartMouseDownStartZoom.
            this.mainChart.ViewXY.ZoomPanOptions.DevicePrimaryButtonAction = UserInteractiveDeviceButtonAction.RectangleZoom;
            this.mainChart.ViewXY.ZoomPanOptions.DeviceSecondaryButtonAction = UserInteractiveDeviceButtonAction.None;
            this.mainChart.ViewXY.ZoomPanOptions.RightToLeftZoomAction = default(RightToLeftZoomActionXY);
            this.mainChart.ViewXY.ZoomPanOptions.WheelZooming = default(WheelZooming);

            // Y axes are stacked in vertical segments with a 30-pixel gap between them.
            // ConfigureXAxes runs next and changes the placement to RightThenLeft, so AllLeft does
            // not last.
            this.mainChart.ViewXY.AxisLayout.YAxesLayout = YAxesLayout.StackedSegmentsNoRange;
            this.mainChart.ViewXY.AxisLayout.SegmentsGap = 30;
            this.mainChart.ViewXY.AxisLayout.YAxisAutoPlacement = YAxisAutoPlacement.AllLeft;

            // Existing segments are disposed before new ones are built. CreateYAxisSegments also
            // clears them itself.
            this.mainChart.ViewXY.AxisLayout.Segments.DisposeAllAndClear();
            
            // The X axes are configured before the segments, cursors, annotation and constant
            // lines, because those are all created against XAxes[0].
            this.ConfigureXAxes();

            this.CreateYAxisSegments();

            //Delete all Y-Axes in LC View
            this.mainChart.ViewXY.YAxes.Clear();

            
            //Display grid settings

            this.SetDistanceBetweenEachYAxes(this.mainChart, true);
            
            // The cursors, annotation and segment divider lines are created only after the axes
            // and segments exist.
            this.CreateLineSeriesCursors();

            this.CreateAnnotation();

            this.CreateSegmentConstantLines();

            //Set anti-aliasing level
            this.mainChart.RenderOptions.AntiAliasLevel = 0;
            this.mainChart.RenderOptions.LineAAType2D = LineAntiAliasingType.Normal;
                        
            // Every handler subscribed below has a matching false call in
            // UnsubscribeMainChartEvents.
            this.SetRangeChangedHandler(true);
            
            this.SetMouseDownHandler(true);

            this.SetMouseUpHandler(true);


            this.SetMouseMoveHandler(true);

            this.SetMouseWheelHandler(true);

            this.SetMouseDoubleClickHandler(true);

            this.SetPreviewKeyDownHandler(true);
                     
            //Mouse coordinate tooltip            
            this.mySetCursorXDelegate = new SetCursorXDelegate(this.MySetCursorXDelegateMethod);

            //Title Clicked
           this.SetTitleClickHandler(true);

            
            this.SetSizeChangedHandler(true);

            this.SetZoomedHandler(true);

            this.EndChartUpdate();

            
        }


        /// <summary>
        /// Splits the plot into SegmentCount segments of equal relative height. For example, 4
        /// segments get a height of 100 / 4 = 25 each. When SegmentCount is zero, the loop adds no
        /// segments.
        /// </summary>
        private void CreateYAxisSegments()
        {
            this.mainChart.ViewXY.AxisLayout.Segments.DisposeAllAndClear();
            double segmentHeight = 100d / SegmentCount;

            this.mainChart.ViewXY.AutoPadding = new Padding(15);

            for (int i = 0; i < SegmentCount; i++)
            {
                YAxisSegment segment = new YAxisSegment(this.mainChart.ViewXY.AxisLayout)
               {
                    Height = segmentHeight
                };
                this.mainChart.ViewXY.AxisLayout.Segments.Add(segment);
            }
        }

        /// <summary>
        /// Sets up the primary X axis and adds a second X axis that carries the visible labels.
        /// </summary>
        private void ConfigureXAxes()
        {
            this.mainChart.ViewXY.XAxes[0].Title.Text = "";
            this.mainChart.ViewXY.XAxes[0].Title.Visible = false;
            this.mainChart.ViewXY.XAxes[0].LabelsFont = new Font(this.Font.FontFamily, GallaNor.FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier) / this.fontScale, FontStyle.Regular);
            // The X axis shows dates only when the "DateAxis" general setting equals "True".
            // Otherwise it shows plain numbers, and in oscilloscope mode the labels are formatted
            // automatically.
            if (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("DateAxis", false).settingValue == Boolean.TrueString)
            {
                this.mainChart.ViewXY.XAxes[0].ValueType = AxisValueType.DateTime;
            }
            else
            {
                this.mainChart.ViewXY.XAxes[0].ValueType = AxisValueType.Number;

                if (this.chartControlMode == ChartMode.OSCILLOSCOPEMODE)
                    this.mainChart.ViewXY.XAxes[0].AutoFormatLabels = true;
            }

            ViewXY view = this.mainChart.ViewXY;
            view.AxisLayout.YAxisAutoPlacement = YAxisAutoPlacement.RightThenLeft;
            
            //Add extra axis to show legend at top left side of chart
            this.XAxis = new AxisX(view)
           {
                AllowUserInteraction = false,
                AutoFormatLabels = false,
                CustomTicksEnabled = true,
                AxisColor = Color.Transparent,
                MajorGrid =
           {
                Color = Color.Transparent,
                Pattern = LinePattern.None
           },
                LabelsColor = (this.chartSplitContainer.BackColor) == Color.White ? Color.Black : Color.White,
            };
            
            this.XAxis.Title.Visible = false;
            this.XAxis.MajorDivTickStyle.Color =Color.Transparent;            
            // display labels for top left axis in bold
            this.XAxis.LabelsFont =new Font(this.mainChart.ViewXY.XAxes[0].LabelsFont.FontFamily, this.mainChart.ViewXY.XAxes[0].LabelsFont.Size, FontStyle.Bold);
            this.XAxis.AllowScaling = false;
            view.XAxes.Add(this.XAxis);
            // OnXAxisRangeChanged keeps the label axis in step with every range change of the
            // primary axis.
            this.mainChart.ViewXY.XAxes[0].RangeChanged += this.OnXAxisRangeChanged;
        }

        //Ensures LC's default X axis range is hidden and only the top left X axis range is shown when inspecting the chart.
        private void OnXAxisRangeChanged(object sender, RangeChangedEventArgs e)
        {
            e.CancelRendering = true;
            this.XAxis.SetRange(e.NewMin, e.NewMax);
        }

        /// <summary>
        /// Adds one draggable divider line for each boundary between adjacent segments, which is
        /// why the loop stops one short of the segment count. A divider is only added when its
        /// segment holds at least one Y axis, and it is bound to the first axis in that segment.
        /// </summary>
        private void CreateSegmentConstantLines()
        {
            //Remove event from previous constantlines
            foreach (ConstantLine constantLine in this.mainChart.ViewXY.ConstantLines)
            {
                constantLine.MouseDown -= this.OnConstantLineMouseDown;
                constantLine.MouseUp -= this.OnConstantLineMouseUp;
            }
            this.mainChart.ViewXY.ConstantLines.Clear();
            for (int segment = 0; segment < (this.mainChart.ViewXY.AxisLayout.Segments.Count - 1); segment++)
            {
                if (this.mainChart.ViewXY.GetYAxesInSegment(segment).Count > 0)
                {
                    AxisY yAxis = this.mainChart.ViewXY.GetYAxesInSegment(segment)[0];

                    ConstantLine line = new ConstantLine(this.mainChart.ViewXY, this.mainChart.ViewXY.XAxes[0], yAxis);
                    line.MouseDown += new MouseEventHandler(this.OnConstantLineMouseDown);
                    line.MouseUp += new MouseEventHandler(this.OnConstantLineMouseUp);

                    // The Tag holds the index of the segment above this divider, so the mouse
                    // handlers can tell which boundary is being dragged.
                    line.Tag = segment;
                    // Semi-transparent grey, 5 pixels wide. The line is excluded from auto-fit and
                    // from the legend, so it never changes axis ranges or legend entries.
                    line.LineStyle.Color = Color.FromArgb(100, 100, 100, 100);
                    line.LineStyle.Width = 5;
                    line.IncludeInAutoFit = false;
                    line.ShowInLegendBox = false;

                    this.mainChart.ViewXY.ConstantLines.Add(line);
                }

            }
        }

        private void CreateAnnotation()
        {
            //Add Annotation For CursorXValue Display
            this.mainChart.ViewXY.Annotations.Clear();
            // The annotation is placed in screen coordinates, offset 130 pixels right and 200
            // pixels up. It is created hidden with empty text and cannot be moved by the user.
            AnnotationXY AintXYAnn1 = new AnnotationXY(this.mainChart.ViewXY, this.mainChart.ViewXY.XAxes[0], this.mainChart.ViewXY.YAxes[0]) { Style = AnnotationStyle.Basic, LocationCoordinateSystem = CoordinateSystem.ScreenCoordinates };
            AintXYAnn1.LocationRelativeOffset.X = 130;
            AintXYAnn1.LocationRelativeOffset.Y = -200;
            AintXYAnn1.Sizing = AnnotationXYSizing.Automatic;
            AintXYAnn1.TextStyle.Font = new Font("Lucida console", GallaNor.FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier), FontStyle.Regular);
            AintXYAnn1.TextStyle.Color = Color.Black;
            AintXYAnn1.Text = "";
            AintXYAnn1.Fill.Color = Color.White;
            AintXYAnn1.Fill.GradientColor = Color.White;
            AintXYAnn1.BorderVisible = false;
            AintXYAnn1.AllowTargetMove = false;
            AintXYAnn1.Visible = false;
            this.mainChart.ViewXY.Annotations.Add(AintXYAnn1);
        }

        /// <summary>
        /// Creates two hidden cursors on the primary X axis, each with its own position, mouse-down
        /// and mouse-up handlers. Their line colours come from series colours 0 and 1, and their
        /// track points use the foreground colour.
        /// </summary>
        private void CreateLineSeriesCursors()
        {
            this.mainChart.ViewXY.LineSeriesCursors.Clear();
            //UI cursor 1 to get cursor movement in red color
            this.primaryCursor = new LineSeriesCursor(this.mainChart.ViewXY, this.mainChart.ViewXY.XAxes[0]) { Visible = false };
            this.mainChart.ViewXY.LineSeriesCursors.Add(this.primaryCursor);
            this.SetCursorPositionHandler(true);
            this.SetCursor0MouseDownHandler(true);
            this.SetCursor0MouseUpHandler(true);
            this.primaryCursor.LineStyle.Color = this.GetSeriesColor(0);
            this.primaryCursor.TrackPoint.Color1 = this.GetForegroundColor();
            this.primaryCursor.TrackPoint.Color2 = this.GetForegroundColor();
            // Snapping to data points follows the isLayoutSuspended flag at the moment the cursors
            // are created.
            this.primaryCursor.SnapToPoints = this.isLayoutSuspended;

            //UI cursor 2 to get cursor movement in red color
            this.secondaryCursor = new LineSeriesCursor(this.mainChart.ViewXY, this.mainChart.ViewXY.XAxes[0]) { Visible = false };
            this.mainChart.ViewXY.LineSeriesCursors.Add(this.secondaryCursor);
            this.SetCursor1PositionHandler(true);
            this.SetCursor1MouseDownHandler(true);
            this.ToggleCursorMouseUp(true);
            this.secondaryCursor.LineStyle.Color = this.GetSeriesColor(1);
            this.secondaryCursor.TrackPoint.Color1 = this.GetForegroundColor();
            this.secondaryCursor.TrackPoint.Color2 = this.GetForegroundColor();
            this.secondaryCursor.SnapToPoints = this.isLayoutSuspended;
        }


        /// <summary>
        /// Stores the new percentage, then refreshes the cursor value display inside an update
        /// batch so it is redrawn once with the new size.
        /// </summary>
        public void SetCurrentValuesFontSizePercentage(int _CurrentValuesFontSizePercentage)
        {
            this.fontScalePercent = _CurrentValuesFontSizePercentage;
            this.BeginChartUpdate();
            this.UpdateCursorDisplay(-1);
            this.EndChartUpdate();
        }

        /// <summary>
        /// Detaches the handlers that CreateMainChart, CreateLineSeriesCursors and
        /// CreateSegmentConstantLines attached. Because the constant lines are not cleared, their
        /// handlers are removed one line at a time.
        /// </summary>
        public void UnsubscribeMainChartEvents()
        {
            this.SetRangeChangedHandler(false);
            this.SetTitleClickHandler(false);
            this.SetSizeChangedHandler(false);
            this.SetZoomedHandler(false);

            this.SetMouseDownHandler(false);

            this.SetMouseUpHandler(false);
            this.SetMouseMoveHandler(false);
            this.SetMouseWheelHandler(false);

            this.SetMouseDoubleClickHandler(false);

            this.SetPreviewKeyDownHandler(false);

            this.SetCursorPositionHandler(false);
            this.SetCursor0MouseDownHandler(false);
            this.SetCursor0MouseUpHandler(false);
            this.SetCursor1PositionHandler(false);
            this.SetCursor1MouseDownHandler(false);
            this.ToggleCursorMouseUp(false);

            

            foreach (ConstantLine constantLine in this.mainChart.ViewXY.ConstantLines)
            {
                constantLine.MouseDown -= this.OnConstantLineMouseDown;
                constantLine.MouseUp -= this.OnConstantLineMouseUp;
            }
        }

        /// <summary>
        /// Detaches a different set of handlers through the Toggle methods. It shares only
        /// SetMouseMoveHandler with UnsubscribeMainChartEvents.
        /// </summary>
        public void UnsubscribeZoomChartEvents()
        {
            this.ToggleChartDoubleClick(false);
            this.ToggleChartPreviewKeyDown(false);
            this.ToggleChartResize(false);

            this.SetMouseMoveHandler(false);

            this.ToggleFirstCursorMouseClick(false);

            this.ToggleSecondCursorPositionChanged(false);

            this.ToggleSecondCursorMouseClick(false);
        }

        /// <summary>
        /// Decides before each render whether the Y-axis labels fit. activeSegmentColumn becomes
        /// the largest number of visible axes found in any single segment, and each axis is given
        /// 30 pixels.
        /// </summary>
        private void OnBeforeRendering(object sender, BeforeRenderingEventArgs e)
        {
            //Perform below code when user change chart dimensions
            //Get the maximum number of Y-axes displayed in the segment
            this.activeSegmentColumn = 0;
            for (int i = 0; i < this.SegmentCount; i++)
            {
                int axisCount = 0;
                // For segment i, only series that are visible, have a valid axis index, have that
                // axis in segment i and have their axis visible are counted. axisCount restarts at
                // zero for each segment.
                foreach (string seriesName in this.SeriesData.GetACopyOfPrivateDictionary().Keys)
                {
                    if (this.SeriesData.GetSeriesVisible(seriesName))
                    {
                        int series = this.GetAssignYAxisIndex(this.mainChart, seriesName);
                        if (series >= 0 && series < this.mainChart.ViewXY.YAxes.Count && this.mainChart.ViewXY.YAxes[series].SegmentIndex == i && this.SeriesData.GetAxisVisible(seriesName))
                        {
                            axisCount = axisCount + 1;
                            if (this.activeSegmentColumn < axisCount)
                            {
                                this.activeSegmentColumn = axisCount;
                            }
                        }
                    }
                }
            }
            //Also include labels and bigger zoom setting wil bigger lables in view settings 
            this.activeSegmentRow = this.activeSegmentColumn * 30;

            // Example: with at most 3 axes in one segment, activeSegmentRow is 90, so a render
            // narrower than 240 pixels hides all Y axes and sets the left margin to 30. isDragging
            // records that the axes were hidden.
            if (e.Width < this.activeSegmentRow + 150)
            {
                this.isDragging = true;
                for (int x = 0; x < this.SegmentCount; x++)
                {
                    for (int yAxis = 0; yAxis < this.mainChart.ViewXY.GetYAxesInSegment(x).Count; yAxis++)
                    {
                        if (this.mainChart.ViewXY.GetYAxesInSegment(x)[yAxis].Visible)
                        {
                            this.mainChart.ViewXY.GetYAxesInSegment(x)[yAxis].Visible = false;//Hide axis label in ECT SCADA
                        }
                    }
                }
                Padding margins = this.mainChart.ViewXY.Margins;
                margins.Left = 30;
                // The margins are only assigned when they differ, so each render does not reassign
                // identical margins.
                if (this.mainChart.ViewXY.Margins != margins)
                {
                    this.mainChart.ViewXY.Margins = margins;
                }
            }
            else if (this.isDragging)
            {
                //This is for when the form is maximised and then restored
                this.isDragging = false;
                foreach (string axisName in this.SeriesData.GetACopyOfPrivateDictionary().Keys)
                {
                    if (this.SeriesData.GetSeriesVisible(axisName))
                    {
                        int axisIndex = this.GetAssignYAxisIndex(this.mainChart, axisName);
                        if (axisIndex >= 0 && axisIndex < this.mainChart.ViewXY.YAxes.Count && this.SeriesData.GetAxisVisible(axisName) && this.mainChart.ViewXY.YAxes[axisIndex].Visible == false)
                        {
                            this.mainChart.ViewXY.YAxes[axisIndex].Visible = true;//Revert showing axis again
                        }
                    }
                }

                // The left margin is 30 pixels for each axis in the busiest segment, with a
                // minimum of one axis. For example, 0 axes gives 30 and 3 axes gives 90.
                int marginsLeft = this.activeSegmentColumn;
                if (marginsLeft == 0)
                {
                    marginsLeft = 1;
                }
                if (this.mainChart.ViewXY.Margins.Left != (marginsLeft * 30))
                {
                    Padding margins1 = this.mainChart.ViewXY.Margins;
                    margins1.Left = marginsLeft * 30;
                    this.mainChart.ViewXY.Margins = margins1;//Revert ECTSCADA to original margin
                }
            }
        }


        private void HandleSizeChanged(object sender, System.EventArgs e)
        {
            this.SizeChanged_Code();
        }
        /// <summary>
        /// Public so the same axis re-indexing can be started without a resize event. It runs
        /// inside an update batch to avoid several redraws.
        /// </summary>
        public void SizeChanged_Code()
        {
            this.BeginChartUpdate();
            this.Axis_SetIndex();
            this.EndChartUpdate();
           
        }

        /// <summary>
        /// Stores the pointer position on every move. While a right-button pan is active, the X
        /// range is shifted so the value under the pointer stays the one captured on mouse down.
        /// </summary>
        private void OnChartMouseMove(object sender, MouseEventArgs e)
        {
            this.cursorPixelX = e.X;
            this.comparedChannelIndex = e.Y;
            if (isDetailsCompacted == true)
            {
                int[] dummy = new int[1];
                dummy[0] = e.Location.X;
                double[] dummy2;
                this.mainChart.ViewXY.XAxes[0].CoordsToValues(dummy, out dummy2, false);
                // Example: with a range of 0 to 100 and 40 captured, moving to where the pointer
                // reads 50 gives temp = 10. The range becomes -10 to 90, and the pointer again
                // reads 40.
                double temp = dummy2[0] - cursorTimeOffset;
                this.mainChart.ViewXY.XAxes[0].Minimum = this.mainChart.ViewXY.XAxes[0].Minimum - temp;
                this.mainChart.ViewXY.XAxes[0].Maximum = this.mainChart.ViewXY.XAxes[0].Maximum - temp;
                
                this.mainChart.Refresh();
                // This results in the captured value again, so the anchor stays fixed for the
                // whole drag.
                cursorTimeOffset = dummy2[0] - temp;
            }

        }

        /// <summary>
        /// Puts every visible series title back at its default location, and repaints only when at
        /// least one title was reset.
        /// </summary>
        private void ResetSeriesTitleLocations()
        {
            if (pointsByName.Count == 0)
            {
                return;
            }

            bool anyReset = false;
            foreach (KeyValuePair<string, PointIntXY> keyValuePair in this.pointsByName)
            {
                LightningChartLib.WinForms.Charting.Titles.SeriesTitle seriesTitle = this.GetSeriesTitle(keyValuePair.Key);
                if (seriesTitle != null && seriesTitle.Visible == true)
                {
                    seriesTitle.ResetLocation();
                    anyReset = true;
                }

            }

            if (anyReset)
            {
                this.mainChart.Invalidate();
            }
        }

        private void OnSeriesTitleMouseDown(object sender, MouseEventArgs e)
        {
        }

        private void OnChartMouseUpResetTitles(object sender, MouseEventArgs e)
        {
            this.ResetSeriesTitleLocations();
        }

        /// <summary>
        /// Ends any pending divider drag and any right-button pan.
        /// </summary>
        private void OnChartMouseUpEndZoom(object sender, MouseEventArgs e)
        {
            if (activeConstantLine != null)
            {
                // The field is cleared before DragSegmentDivider runs, so a later mouse up does
                // not apply the same drag a second time.
                ConstantLine constantLine = this.activeConstantLine;
                this.activeConstantLine = null;
                this.DragSegmentDivider(constantLine);
            }
            if (isDetailsCompacted == true)
            {
                isDetailsCompacted = false;
                // The final range of the pan is recorded as a zoom step, and listeners are then
                // told that the range changed.
                ZoomHandler.AddZoom(this.mainChart.ViewXY.XAxes[0].Minimum, this.mainChart.ViewXY.XAxes[0].Maximum);
                this.NotifyRangeChanged();
            }
        }

        private void OnChartMouseDownStartZoom(object sender, MouseEventArgs e)
        {
            // Only the right button starts a pan. It captures the X value under the pointer, which
            // OnChartMouseMove then keeps fixed under the pointer.
            if (e.Button == MouseButtons.Right)
            {
                isDetailsCompacted = true;

                int[] dummy = new int[1];
                dummy[0] = e.Location.X;
                double[] dummy2;
                this.mainChart.ViewXY.XAxes[0].CoordsToValues(dummy, out dummy2, false);
                cursorTimeOffset = dummy2[0];
            }
        }

        

        /// <summary>
        /// The left arrow moves the cursor to the previous sample and the right arrow to the next
        /// one. Other keys are ignored.
        /// </summary>
        private void OnPreviewKeyDownNavigate(object sender, PreviewKeyDownEventArgs e)
        {
            Keys keyCode = e.KeyCode;
            if (keyCode != Keys.Left)
            {
                if (keyCode == Keys.Right)
                {
                    this.NudgeCursorToNextSample(1);
                }
            }
            else
            {
                this.NudgeCursorToNextSample(-1);
            }
        }
    }
}
