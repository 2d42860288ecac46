/*
 * Turns edits in the series grid into chart changes: each edited cell is compared with the value
 * held in SeriesData, stored there when it differs, and then pushed to the main and overview
 * charts. The main chart's plot is split into stacked Y-axis segments, and a series' segment index
 * is clamped to 0..4. The segment count grows or shrinks to cover the highest segment used by any
 * visible series, and a draggable constant line marks each divider between segments. Dragging a
 * divider re-splits the height of its two neighbours, after which Axis_SetIndex re-centres every
 * divider line and recomputes the segment pixel heights. The rest of the code rebuilds point
 * arrays into step shapes, links line hover to grid rows, sets cursor snapping and lays out the
 * stacked Y axes and margins.
 */
#region

using System;
using System.Windows.Forms;
using System.Drawing;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;

using ElneTix;
using LightningChartLib.WinForms.Charting;
using LightningChartLib.WinForms.Charting.SeriesXY;
using LightningChartLib.WinForms.Charting.Axes;
using LightningChartLib.WinForms.Charting.Views.ViewXY;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;

#endregion

namespace ZentaRio
{
	public partial class ELVENOChart : UserControl
	{

		#region Procedures and Function

		#region DataGridView Procedures and Function + Selection

		/// <summary>
		/// Chooses a branch by the name of the edited column, and each branch reads the row's GUID
		/// from the GUIDC cell. A branch acts only when the cell value differs from the one stored
		/// in SeriesData, so re-committing an unchanged cell does no chart work. Each branch that
		/// acts ends by refreshing the quick grid for the current selection.
		/// </summary>
		private void ApplyGridCellEdit(int RowIndex, int ColIndex)
		{
			if (seriesDataGrid.Columns[ColIndex].Name == "VisibleC")
			{
				string GUIDx = Convert.ToString(seriesDataGrid.Rows[RowIndex].Cells["GUIDC"].Value);
				bool VisibleL = Convert.ToBoolean(seriesDataGrid.Rows[RowIndex].Cells["VisibleC"].Value);
				// Hiding a series also changes which segments are needed and how wide the labels
				// must be, so the whole refresh chain below runs: label widths, axis visibility,
				// segment layout, then the data-refreshed notification.
				if (SeriesData.GetSeriesVisible(GUIDx) != VisibleL)
				{
					SeriesData.SetSeriesVisible(GUIDx, VisibleL);
					// Turn off Bars Row if Series isn't Visible
					if (!VisibleL)
					{
                        if (ListaCanaliCompattata)
                        {
                            seriesDataGrid.Rows[RowIndex].Visible = false;
                        }
                        if (ListaCanaliCompattata)
                        {
                            seriesDataGrid.Rows[RowIndex].Selected = false;
                        }
                    }
					RecalculateLabelWidths();
					RegenChartSeriesAndAxesVisibility_WithChartUpdate();
					SetSeriesSegment();
					OnDataRefreshed();
					SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
					return;
				}
			}
			else if (seriesDataGrid.Columns[ColIndex].Name == "AxisIsVisibleC")
			{
				string GUIDx = Convert.ToString(seriesDataGrid.Rows[RowIndex].Cells["GUIDC"].Value);
				bool VisibleL = Convert.ToBoolean(seriesDataGrid.Rows[RowIndex].Cells["AxisIsVisibleC"].Value);
				// The active segment is cleared before the stored value is compared, so it is
				// reset even when the value has not changed.
				ResetActiveSegment();
				if (SeriesData.GetAxisVisible(GUIDx) != VisibleL)
				{
					SeriesData.SetAxisVisible(GUIDx, VisibleL);
					RegenChartSeriesAndAxesVisibility_WithChartUpdate();
					SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
					return;
				}
			}
			else if (seriesDataGrid.Columns[ColIndex].Name == "MinimumC")
			{
				string GUIDx = Convert.ToString(seriesDataGrid.Rows[RowIndex].Cells["GUIDC"].Value);
				// The cell text is parsed and then written back below in the series' own format
				// with the invariant culture. For example, with format "0.00" an entry of 5
				// becomes "5.00", so the grid shows exactly the value that was stored.
				double MinimumL = ToDoubleValue(seriesDataGrid.Rows[RowIndex].Cells["MinimumC"].Value);
				if (SeriesData.GetMinimum(GUIDx) != MinimumL)
				{
					seriesDataGrid.Rows[RowIndex].Cells["MinimumC"].Value = MinimumL.ToString(SeriesData.GetFormat(GUIDx), CultureInfo.InvariantCulture);
					SeriesData.SetMinimum(GUIDx, MinimumL);
					// The Y-axis index is looked up on the main chart and reused for the overview
					// chart, so both charts must keep each series' Y axis at the same index.
					int ChartIndex = GetAssignYAxisIndex(mainChart, GUIDx);
					mainChart.ViewXY.YAxes[ChartIndex].Minimum = MinimumL;
					InvalidateSeries(mainChart, GUIDx);
                    overviewChart.ViewXY.YAxes[ChartIndex].Minimum = MinimumL;
					InvalidateSeries(overviewChart, GUIDx);
					// Recolours the Min/Max cells after either bound changes; the Maximum branch
					// below follows the same steps.
					UpdateMinMaxCellColors(RowIndex, GUIDx);
					SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
					return;
				}
			}
			else if (seriesDataGrid.Columns[ColIndex].Name == "MaximumC")
			{
				string GUIDx = Convert.ToString(seriesDataGrid.Rows[RowIndex].Cells["GUIDC"].Value);
				double MaximumL = ToDoubleValue(seriesDataGrid.Rows[RowIndex].Cells["MaximumC"].Value);
				if (SeriesData.GetMaximum(GUIDx) != MaximumL)
				{
					seriesDataGrid.Rows[RowIndex].Cells["MaximumC"].Value = MaximumL.ToString(SeriesData.GetFormat(GUIDx), CultureInfo.InvariantCulture);
					SeriesData.SetMaximum(GUIDx, MaximumL);
					int ChartIndex = GetAssignYAxisIndex(mainChart, GUIDx);
					mainChart.ViewXY.YAxes[ChartIndex].Maximum = MaximumL;
					InvalidateSeries(mainChart, GUIDx);
                    overviewChart.ViewXY.YAxes[ChartIndex].Maximum = MaximumL;
					InvalidateSeries(overviewChart, GUIDx);
					UpdateMinMaxCellColors(RowIndex, GUIDx);
					SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
					return;
				}
			}
			else if (seriesDataGrid.Columns[ColIndex].Name == "SegmentC")
			{
				string GUIDx = Convert.ToString(seriesDataGrid.Rows[RowIndex].Cells["GUIDC"].Value);
				// The -1 is because the spinner start from 1 while the segment start from 0. 
				int SegmentL = Convert.ToInt32(seriesDataGrid.Rows[RowIndex].Cells["SegmentC"].Value) - 1;

				// Unlike the other branches, the segment count is not touched here;
				// SetSeriesSegment below grows or shrinks it to fit the new index.
				ResetActiveSegment();

				// The stored segment is clamped to 0..4 before it is compared, and ClampSegment
				// also saves the clamped value back. The new value SegmentL is not clamped here,
				// but SetSeriesSegment clamps it again when it reads it.
				if (ClampSegment(GUIDx, SeriesData.GetSegment(GUIDx)) != SegmentL)
				{
					SeriesData.SetSegment(GUIDx, SegmentL);
					SetSeriesSegment();
					SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
					return;
				}
			}
			else if (seriesDataGrid.Columns[ColIndex].Name == "ThicknessC")
			{
				string GUIDx = Convert.ToString(seriesDataGrid.Rows[RowIndex].Cells["GUIDC"].Value);
				int ThicknessInt = Convert.ToInt32(seriesDataGrid.Rows[RowIndex].Cells["ThicknessC"].Value);
				if (SeriesData.GetThickness(GUIDx) != ThicknessInt)
				{
					SeriesData.SetThickness(GUIDx, ThicknessInt);
					SetSeriesThickness();
					SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
					return;
				}
			}
			else if (seriesDataGrid.Columns[ColIndex].Name == "LineTypeC")
			{
				string GUIDx = Convert.ToString(seriesDataGrid.Rows[RowIndex].Cells["GUIDC"].Value);
				string LineTypeStr = Convert.ToString(seriesDataGrid.Rows[RowIndex].Cells["LineTypeC"].Value);
				// Find the index of the selected line type in the combo box
				int LineTypeIndex = -1;
				// The combo cell holds the display text, so the line type is stored as the
				// position of that text in the cell's item list. If no item matches, the index
				// stays -1 and nothing is applied.
				System.Windows.Forms.DataGridViewComboBoxCell comboCell = (System.Windows.Forms.DataGridViewComboBoxCell)seriesDataGrid.Rows[RowIndex].Cells["LineTypeC"];
				for (int i = 0; i < comboCell.Items.Count; i++)
				{
					if (comboCell.Items[i].ToString() == LineTypeStr)
					{
						LineTypeIndex = i;
						break;
					}
				}
				if (LineTypeIndex >= 0 && SeriesData.GetLineType(GUIDx) != LineTypeIndex)
				{
					int CurrentTypeIndex = SeriesData.GetLineType(GUIDx);
					// Both the old and the new index are passed, so the conversion can tell which
					// shape the points are leaving and which they are entering.
					ApplySeriesLineType(GUIDx, CurrentTypeIndex, LineTypeIndex);
					SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
					return;
				}
			}
			else if (seriesDataGrid.Columns[ColIndex].Name == "FormatC")
			{
				string GUIDx = Convert.ToString(seriesDataGrid.Rows[RowIndex].Cells["GUIDC"].Value);
				string FormatS = Convert.ToString(seriesDataGrid.Rows[RowIndex].Cells["FormatC"].Value);
				if (SeriesData.GetFormat(GUIDx) != FormatS)
				{
					SeriesData.SetFormat(GUIDx, FormatS);
					// The format only affects how values are shown, so a cursor-display refresh is
					// enough and the series are not rebuilt.
					RefreshAfterFormatChange();
					SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
				}
			}
		}

		private void RefreshAfterFormatChange()
		{
			BeginChartUpdate();
			// Passing -1 to UpdateCursorDisplay here and in Axis_SetIndex redraws the cursor
			// readouts, which picks up the new number format.
			UpdateCursorDisplay(-1);
			EndChartUpdate();
		}

		private void OnConstantLineMouseDown(object sender, MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
			{
				// Only a left-button press marks a divider line for dragging; the line stays in
				// activeConstantLine until the button is released.
				activeConstantLine = sender as ConstantLine;
			}
		}

		private void OnConstantLineMouseUp(object sender, MouseEventArgs e)
		{
			if (activeConstantLine != null)
			{
				var previousObj = activeConstantLine;
				// The field is cleared before the resize runs, so a second mouse-up without a new
				// press finds null and does nothing.
				activeConstantLine = null;
				DragSegmentDivider(previousObj);
			}
		}

		private void DragSegmentDivider(ConstantLine sender)
		{
			// Skip if nothing to do
			if (sender == null)
				return;

			BeginChartUpdate();
			var view = mainChart.ViewXY;
			// The Tag is the index of the segment above the divider, set when the line was
			// created, so the divider sits between segment chartIndex and segment chartIndex + 1.
			var chartIndex = (int)sender.Tag;
			var otherChartIndex = chartIndex + 1;
			var heightPrevSeg = view.AxisLayout.Segments[chartIndex].Height;
			var heightNextSeg = view.AxisLayout.Segments[otherChartIndex].Height;
			// Converts the dropped line value to a pixel coordinate on its own Y axis, so it can
			// be measured against the pixel tops and bottoms of the segments.
			var lineValue = view.YAxes[sender.AssignYAxisIndex].ValueToCoord(sender.Value, false);
			var segmentInfo = view.GetGraphSegmentInfo();
			// Pixel span from the top of the upper segment to the bottom of the lower one. This
			// includes the gap between them, and the new split is taken from this span.
			var availableTotalHeight = segmentInfo.SegmentBottoms[otherChartIndex] - segmentInfo.SegmentTops[chartIndex];
			// Skip if no segments available
			if (availableTotalHeight > 0)
			{
				// Calculate position of the new line comparing with available total height
				// From this setup position of lower segment divider
				var offsetY = lineValue - segmentInfo.SegmentTops[chartIndex];
				// Keeps the divider at least 10 px from either end of the span, so neither segment
				// can be dragged down to zero height.
				if (offsetY < 10)
					offsetY = 10;
				if (offsetY > availableTotalHeight - 10)
					offsetY = availableTotalHeight - 10;

				var ratio = offsetY / availableTotalHeight;
				var totalHeight = heightPrevSeg + heightNextSeg;
				// Segment heights are relative weights, so only the pair's total is shared out
				// again. Example: weights 50 and 50, a 400 px span and a drop 100 px below the top
				// give a ratio of 0.25, so the new weights are 25 and 75 and the other segments
				// keep theirs.
				var newHeightCurrent = ratio * totalHeight;
				var newHeightNext = totalHeight - newHeightCurrent;

				// Setup new height for current and next segment
				view.AxisLayout.Segments[chartIndex].Height = newHeightCurrent;
				view.AxisLayout.Segments[otherChartIndex].Height = newHeightNext;
			}
			EndChartUpdate();
			// A second update pass runs after the heights are applied, so the divider lines are
			// re-centred against the new segment bounds.
			BeginChartUpdate();
			Axis_SetIndex();
			EndChartUpdate();
		}

		private void ResetActiveSegment()
		{
			activeSegmentRow = -1;
			activeSegmentColumn = 0;
		}

		/// <summary>
		/// Ridefinisce la posizione delle linee di limite nei segmenti
		/// </summary>
		private void Axis_SetIndex()
		{
            if (mainChart.ViewXY.ConstantLines.Count > 0)
			{
				var view = mainChart.ViewXY;
				var segmentInfo = view.GetGraphSegmentInfo();
				foreach (var line in view.ConstantLines)
				{
					var chartIndex = (int)line.Tag;
					var yAx = view.YAxes[line.AssignYAxisIndex];
					if (segmentInfo.SegmentBottoms.Length > chartIndex && segmentInfo.SegmentTops.Length > chartIndex + 1)
					{
						// Needed to position the line on the divider in the respective segment
						var value = (segmentInfo.SegmentBottoms[chartIndex] + segmentInfo.SegmentTops[chartIndex + 1]) / 2f;
						yAx.CoordToValue(value, out var yNewValue, false);
						line.Value = yNewValue;
					}
				}
			}
			// Runs even when there are no divider lines, so the pixel heights and cursor readouts
			// still follow layout changes.
			UpdateSegmentPixelHeights();
			UpdateCursorDisplay(-1);
		}

		private void OnYAxisRangeChanged(object sender, RangeChangedEventArgs e)
		{
			// A Y-axis range change moves the value-to-pixel mapping, so the divider lines would
			// drift off the gaps. Rendering for this change is cancelled and the lines are
			// re-centred inside an update pass.
			e.CancelRendering = true;
			BeginChartUpdate();
			Axis_SetIndex();
			EndChartUpdate();
		}

		/// <summary>
		/// Rebuilds the segments of the main chart for the current SegmentCount. Unless force is
		/// true, it returns early when the chart already has that many segments. It does not end a
		/// chart update itself, so the caller must wrap it in one.
		/// </summary>
		public void SetSegmentCount_WithoutUpdate(bool force)
		{
			ResetActiveSegment();
			if (mainChart.ViewXY.AxisLayout.Segments.Count == SegmentCount && !force)
			{
				return;
			}

			SeriesData.Count();

			// Handlers are detached before the list is cleared, so the discarded lines no longer
			// call into this control.
			foreach (var line in mainChart.ViewXY.ConstantLines)
			{
				line.MouseDown -= OnConstantLineMouseDown;
				line.MouseUp -= OnConstantLineMouseUp;
			}
			mainChart.ViewXY.ConstantLines.Clear();

			// ERASE all segments OBJ :
			mainChart.ViewXY.AxisLayout.Segments.DisposeAllAndClear();
			// New segments share the height equally. For example, 3 segments get a weight of 33.33
			// each.
			var segmentHeight = 100.0 / SegmentCount;
			for (var i = 0; i < SegmentCount; ++i)
			{
				var segment = new YAxisSegment(mainChart.ViewXY.AxisLayout)
				{Height = segmentHeight};
				mainChart.ViewXY.AxisLayout.Segments.Add(segment);
			}

			// Auto assign Yax the right segment
			foreach (var chiave in SeriesData.GetACopyOfPrivateDictionary().Keys)
			{
				var segmentInt = ClampSegment(chiave, SeriesData.GetSegment(chiave));

				var seriesVisible = SeriesData.GetSeriesVisible(chiave);
				var index = GetAssignYAxisIndex(mainChart, chiave);
				// Hidden series, and series whose segment is at or above the new count, are parked
				// in segment 0.
				mainChart.ViewXY.YAxes[index].SegmentIndex = seriesVisible && (segmentInt < SegmentCount) ? segmentInt : 0;
			}

			// The last segment has no divider below it, so lines are made for segments 0 to
			// count-2 only. A segment without Y axes gets no line, because the line needs an axis
			// to convert its value.
			for (int numberOfSegment = 0; numberOfSegment < mainChart.ViewXY.AxisLayout.Segments.Count - 1; numberOfSegment++)
			{
				if (mainChart.ViewXY.GetYAxesInSegment(numberOfSegment).Count > 0)
				{
					var yAx = mainChart.ViewXY.GetYAxesInSegment(numberOfSegment)[0];
					var yLine = new ConstantLine(mainChart.ViewXY, mainChart.ViewXY.XAxes[0], yAx);
					yLine.MouseUp += OnConstantLineMouseUp;
					yLine.MouseDown += OnConstantLineMouseDown;
					yLine.Tag = numberOfSegment;
					yLine.LineStyle.Color = Color.FromArgb(100, 100, 100, 100);
					yLine.LineStyle.Width = 5;
					yLine.IncludeInAutoFit = false;
					yLine.ShowInLegendBox = false;

					mainChart.ViewXY.ConstantLines.Add(yLine);
				}
			}
			// The first five Y axes are then pinned one to each segment index and hidden beyond
			// SegmentCount. This assumes the chart has at least five Y axes.
			for (var i = 0; i < 5; i++)
			{
				var yAx = mainChart.ViewXY.YAxes[i];
				if (i < SegmentCount)
				{
					yAx.SegmentIndex = i;
					yAx.Visible = true;
				}
				else
				{
					yAx.SegmentIndex = 0;
					yAx.Visible = false;
				}
			}
			FixYAxesPositionMainChart_WithoutMainChartUpdate();
			UpdateSegmentPixelHeights();
		}

		/// <summary>
		/// Linear scan of the grid that returns the first row whose GUIDC cell matches, or -1 if
		/// none does.
		/// </summary>
		public int GetDataGridRowIndexFromGUID(string GUID)
		{
			for (var j = 0; j < seriesDataGrid.Rows.Count; j++)
			{
				if (Convert.ToString(seriesDataGrid.Rows[j].Cells["GUIDC"].Value) == GUID)
				{
					return j;
				}
			}
			return -1;
		}

		/// <summary>
		/// Clamps a segment index to 0..4 and saves the corrected value back to SeriesData, so
		/// later reads agree. For example, -2 is stored and returned as 0, and 7 as 4.
		/// </summary>
		private int ClampSegment(string GUID, int ActSegment)
		{
			if (ActSegment < 0)
			{
				ActSegment = 0;
				SeriesData.SetSegment(GUID, ActSegment);
				return ActSegment;
			}
			else if (ActSegment > 4)
			{
				ActSegment = 4;
				SeriesData.SetSegment(GUID, ActSegment);
				return ActSegment;
			}

			return ActSegment;
		}

		public void SetSeriesSegment()
		{
			BeginChartUpdate();
			foreach (var line in mainChart.ViewXY.ConstantLines)
			{
				line.MouseUp -= OnConstantLineMouseUp;
				line.MouseDown -= OnConstantLineMouseDown;
			}
			mainChart.ViewXY.ConstantLines.Clear();

			// First pass: each visible series moves its Y axis to its segment. If the segment lies
			// beyond the current count, the count grows and the segments are rebuilt first; for
			// example, segment index 3 with a count of 2 raises the count to 4.
			var num = seriesDataGrid.Rows.Count;
			for (var rowIndex = 0; rowIndex < num; rowIndex++)
			{
				var GUIDx = Convert.ToString(seriesDataGrid.Rows[rowIndex].Cells["GUIDC"].Value);
				var seriesVisible = SeriesData.GetSeriesVisible(GUIDx);
				var segmentInt = ClampSegment(GUIDx, SeriesData.GetSegment(GUIDx));
				var ii = GetAssignYAxisIndex(mainChart, GUIDx);
				if (ii >= 0)
				{
					if (seriesVisible)
					{
						if (segmentInt + 1 > SegmentCount)
						{
							SegmentCount = segmentInt + 1;
							SetSegmentCount_WithoutUpdate(false);
						}
						mainChart.ViewXY.YAxes[ii].SegmentIndex = segmentInt;
					}
					else
					{
						//Not visible, all assigned to segment index 0
						mainChart.ViewXY.YAxes[ii].SegmentIndex = 0;
					}
					ResetActiveSegment();
				}
			}
			// Second pass: finds the smallest count, at least 1, that still covers every visible
			// series, and shrinks the layout to it. This removes segments left empty after a
			// series was hidden or moved down.
			var SegmentCountNew = 1;
			for (var i = 0; i < seriesDataGrid.Rows.Count; ++i)
			{
				var guid = Convert.ToString(seriesDataGrid.Rows[i].Cells["GUIDC"].Value);
				var visible = SeriesData.GetSeriesVisible(guid);
				var segmentInt = ClampSegment(guid, SeriesData.GetSegment(guid));
				if (visible)
				{
					if (segmentInt + 1 > SegmentCountNew)
					{
						SegmentCountNew = segmentInt + 1;
					}
				}
			}
			if (SegmentCountNew < SegmentCount)
			{
				SegmentCount = SegmentCountNew;
				SetSegmentCount_WithoutUpdate(false);
			}
			// Rebuilding the segments above may have added divider lines for an older axis
			// assignment, so all lines are cleared and made again for the final layout.
			foreach (var line in mainChart.ViewXY.ConstantLines)
			{
				line.MouseUp -= OnConstantLineMouseUp;
				line.MouseDown -= OnConstantLineMouseDown;
			}
			mainChart.ViewXY.ConstantLines.Clear();

			for (int numberOfSegment = 0; numberOfSegment < mainChart.ViewXY.AxisLayout.Segments.Count - 1; numberOfSegment++)
			{
				if (mainChart.ViewXY.GetYAxesInSegment(numberOfSegment).Count > 0)
				{
					var yAx = mainChart.ViewXY.GetYAxesInSegment(numberOfSegment)[0];
					var yLine = new ConstantLine(mainChart.ViewXY, mainChart.ViewXY.XAxes[0], yAx);
					yLine.MouseUp += OnConstantLineMouseUp;
					yLine.MouseDown += OnConstantLineMouseDown;
					yLine.Tag = numberOfSegment;
					yLine.LineStyle.Color = Color.FromArgb(100, 100, 100, 100);
					yLine.LineStyle.Width = 5;
					yLine.IncludeInAutoFit = false;
					yLine.ShowInLegendBox = false;
					mainChart.ViewXY.ConstantLines.Add(yLine);
				}
			}
			FixYAxesPositionMainChart_WithoutMainChartUpdate();
			Axis_SetIndex();
			EndChartUpdate();
		}

		/// <summary>
		/// Applies the stored thickness to every series listed in the grid, inside update passes on
		/// both charts. Rows with an empty GUID are skipped.
		/// </summary>
		public void SetSeriesThickness()
		{
			BeginChartUpdate();
			BeginOverviewUpdate();

			var num = seriesDataGrid.Rows.Count;
			for (var rowIndex = 0; rowIndex < num; rowIndex++)
			{
				var guid = Convert.ToString(seriesDataGrid.Rows[rowIndex].Cells["GUIDC"].Value);
				var thickness = SeriesData.GetThickness(guid);
				if (guid != "")
				{
					SetLineWidth(guid, thickness);
				}
			}
			EndChartUpdate();
			EndOverviewUpdate();
		}
		#endregion
        #region Step Line
        /// <summary>
        /// Builds a step line that holds each Y until the next X and then rises straight up.
        /// Example: (0,1),(1,3),(2,2) becomes (0,1),(1,1),(1,3),(2,3),(2,2). The output has 2n-1
        /// points, so at least one input point is required.
        /// </summary>
        private LightningChartLib.WinForms.Charting.SeriesPoint[] ToStepPoints(LightningChartLib.WinForms.Charting.SeriesPoint[] points)
		{
			var pointsCount = points.Length;
			var pointsList = new LightningChartLib.WinForms.Charting.SeriesPoint[2 * pointsCount-1];
			var pi = 0;
			for (var i = 0; i < pointsCount; ++i)
			{
				if (i > 0)
				{
					pointsList[pi].X = points[i].X;
                    pointsList[pi++].Y = points[i - 1].Y;
				}
				pointsList[pi].X = points[i].X;
				pointsList[pi++].Y = points[i].Y;
			}
			return pointsList;
		}
        #endregion
        #region Post Discharge
        /// <summary>
        /// Builds a step line in which each interval already carries the next point's Y. Example:
        /// (0,1),(1,3),(2,2) becomes (0,3),(1,3),(1,2),(2,2),(2,2). The last input point keeps its
        /// own Y and adds no second point.
        /// </summary>
        private LightningChartLib.WinForms.Charting.SeriesPoint[] ToStepAfterPoints(LightningChartLib.WinForms.Charting.SeriesPoint[] rawPoints)
        {
            var len = rawPoints.Length;
            LightningChartLib.WinForms.Charting.SeriesPoint[] newPoints =
                new LightningChartLib.WinForms.Charting.SeriesPoint[2 * len - 1];

            var pi = 0;

            for (int i = 0; i < len; i++)
            {
                newPoints[pi].X = rawPoints[i].X;

                if (i < len - 1)
                {
                    // Uses next Y value
                    newPoints[pi].Y = rawPoints[i + 1].Y;
                }
                else
                {
                    // Last point uses original Y
                    newPoints[pi].Y = rawPoints[i].Y;
                }

                // Skip adding second point on last input point
                if (i == len - 1)
                {
                    break;
                }

                ++pi;

                if (i < len - 1)
                {
                    // Each extra point extends to the x value of next input point
                    newPoints[pi].X = rawPoints[i + 1].X;
                }
                else
                {
                    // Last input point has no next one, thus just zero duration
                    newPoints[pi].X = rawPoints[i].X;
                }

                newPoints[pi].Y = newPoints[pi - 1].Y;

                ++pi;
            }

            // Trims the array to the points actually written, pi + 1 in all.
            if (newPoints.Length != pi + 1)
            {
                Array.Resize(ref newPoints, pi + 1);
            }

            return newPoints;
        }
        #endregion
        #region PostSampleAndHold
        /// <summary>
        /// Builds a step line whose vertical jumps sit halfway between neighbouring X values.
        /// Example: (0,1),(2,3),(4,2) becomes (0,1),(1,1),(1,3),(3,3),(3,2),(4,2). The first input
        /// point is read unchecked, so at least one point is required.
        /// </summary>
        private LightningChartLib.WinForms.Charting.SeriesPoint[] ToMidpointStepPoints(LightningChartLib.WinForms.Charting.SeriesPoint[] rawPoints)
        {
            var length = rawPoints.Length;
            var newPoints = new LightningChartLib.WinForms.Charting.SeriesPoint[2 * length];
            var i = 0;
            // First point is preserved
            newPoints[0].X = rawPoints[0].X;
            newPoints[0].Y = rawPoints[0].Y;
            for (var j = 0; j < length; ++j)
            {
                ++i;

                // Use Y value of original point on loop
                newPoints[i].Y = rawPoints[j].Y;

                // The step is placed halfway to the next input point
                if (j < (length - 1))
                {
                    newPoints[i].X = (rawPoints[j].X + rawPoints[j + 1].X) / 2.0;
                }
                else
                {
                    newPoints[i].X = rawPoints[j].X;
                }

                if (j < length - 1)
                {
                    ++i;
                    newPoints[i].X = newPoints[i - 1].X;
                    // Each extra point takes the Y value of next input point
                    newPoints[i].Y = rawPoints[j + 1].Y;
                }
            }

            // The array is allocated for 2n points but 2n-1 are written, so it is trimmed to i + 1
            // entries.
            if (newPoints.Length != i + 1)
            {
                Array.Resize(ref newPoints, i + 1);
            }
            return newPoints;
        }
		#endregion

		#endregion

		#region Show Mouse Over time

		/// <summary>
		/// Turns segment cursor snapping on or off
		/// </summary>
		public void SnapToNearestDataPoint(bool value)
		{
			// The flag is stored in isLayoutSuspended and copied to both main-chart cursors and
			// both overview cursors.
			isLayoutSuspended = value;
			primaryCursor.SnapToPoints = isLayoutSuspended;
			secondaryCursor.SnapToPoints = isLayoutSuspended;
			OverviewCursorA.SnapToPoints = isLayoutSuspended;
			OverviewCursorB.SnapToPoints = isLayoutSuspended;
		}

        #endregion

        #region DragNDrop

        /// <summary>
        /// Highlight the grid row and title of the series under the mouse
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnLineMouseSelectRow(object sender, MouseEventArgs e)
		{
			// An empty GUID means the sender is not linked to a series, so there is no row to
			// highlight.
			var guid = GetGUIDFromObject(sender);
			if (guid == "")
			{
				return;
			}
			var indexInDataGridView = GetDataGridRowIndexFromGUID(guid);
			if (indexInDataGridView >= 0)
			{
                HighlightGridRow(indexInDataGridView);
				HighlightSeriesTitle(GetSeriesTitle(guid));
			}
		}

		/// <summary>
		/// Remove the highlight of the grid row and title of the series
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void OnLineMouseDeselectRow(object sender, MouseEventArgs e)
		{
			var guid = GetGUIDFromObject(sender);
			if (guid == "")
			{
				return;
			}
			// Undoes OnLineMouseSelectRow for the same series: clears the row highlight and
			// restores the title.
			var indexInDataGridView = GetDataGridRowIndexFromGUID(guid);
			if (indexInDataGridView >= 0)
			{
				ClearGridRowHighlight(indexInDataGridView);
				ResetSeriesTitle(GetSeriesTitle(guid));
			}
		}

		/// <summary>
		/// Puts all Y axes on the left and, within each segment, stacks the visible axes 30 px
		/// apart: the first has offset 0, the next -30, then -60. The left margin is 30 px times
		/// the largest stack found in any segment, and at least 30. For example, three axes in one
		/// segment and one in another give a margin of 90.
		/// </summary>
		public void FixYAxesPositionMainChart_WithoutMainChartUpdate()
		{
			mainChart.ViewXY.AxisLayout.YAxisAutoPlacement = YAxisAutoPlacement.AllLeft;
			int numVisibleYaxInSegmentMax = 0;
			for (int currentSegment = 0; currentSegment < SegmentCount; currentSegment++)
			{
				int numVisibleYaxAssignedToSegment = 0;
				foreach (var guid in SeriesData.GetACopyOfPrivateDictionary().Keys)
				{
					int i = GetAssignYAxisIndex(mainChart, guid);
					if (i >= 0)
					{
						if (mainChart.ViewXY.YAxes[i].SegmentIndex == currentSegment)
						{
							if (mainChart.ViewXY.YAxes[i].Visible == true)
							{
								mainChart.ViewXY.YAxes[i].Position = 0;
								mainChart.ViewXY.YAxes[i].PositionOffset = (-numVisibleYaxAssignedToSegment) * 30;
								numVisibleYaxAssignedToSegment++;
								if (numVisibleYaxInSegmentMax < numVisibleYaxAssignedToSegment)
								{
									numVisibleYaxInSegmentMax = numVisibleYaxAssignedToSegment;
								}
							}
						}
					}
				}
			}
			UpdateSegmentPixelHeights();
			if (numVisibleYaxInSegmentMax == 0)
			{
				numVisibleYaxInSegmentMax = 1;
			}
			Padding FIChartInnerMargin = mainChart.ViewXY.Margins;
			FIChartInnerMargin.Left = numVisibleYaxInSegmentMax * 30;
			mainChart.ViewXY.Margins = FIChartInnerMargin;
		}

		private void UpdateSegmentPixelHeights()
		{
			for (int i = 0; i < SegmentCount; i++)
			{
				// Converts each segment's weight into pixels of the chart height, after taking 30
				// px for each gap between segments. Example: two segments at 50 each on a 630 px
				// chart give (630 - 30) * 0.5 = 300 px each. The array must hold at least
				// SegmentCount entries.
				channelColumnWidths[i] = (int)((mainChart.ViewXY.AxisLayout.Segments[i].Height / 100.0) * (mainChart.Height - ((SegmentCount - 1) * 30)));
			}
		}

		private void ConfigureOverviewMargins()
		{
            // Automatic margins are turned off, so the fixed 30 px left margin set below is not
            // overridden.
            overviewChart.ViewXY.AxisLayout.AutoAdjustMargins = false;
			Padding FIChartInnerMargin = overviewChart.ViewXY.Margins;
			FIChartInnerMargin.Left = 30;
			overviewChart.ViewXY.Margins = FIChartInnerMargin;
		}
		#endregion
	}


}
