/*
 * A dialog for choosing channels of a part and, once the part's data has been read, a time range
 * over them. The constructor fills a grid with one row per managed channel, except the channel
 * named MARKER@ELVENO, and works out the full time span of the channels. If data is loaded, it
 * then builds a preview chart with a draggable range band, two edge markers and shaded bands taken
 * from the marker channel. Selection changes redraw the preview and refresh a point-count summary,
 * and that summary decides whether OK is enabled. When OK is clicked, the band's range and the
 * selected channel indexes are copied into the public properties, which the caller reads after the
 * dialog closes.
 */
using DevComponents.DotNetBar.SuperGrid;
using ElneTix;
using GallaNor;
using LightningChartLib.WinForms.Charting.Axes;
using LightningChartLib.WinForms.Charting.EventMarkers;
using LightningChartLib.WinForms.Charting.SeriesXY;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using Charting = LightningChartLib.WinForms.Charting;

namespace ZentaRio
{
	/// <summary>
	/// A caller builds the dialog with a part, shows it, and after it closes reads
	/// DialogSelectedChannelTabelIndexes, the two DialogSelectedRange values and FullSelection.
	/// </summary>
	public class TimeRangeSelector : Form
	{
		/// <summary>
		/// Holds row indexes into the part's Channels table, not grid positions. The OK click
		/// appends to this list and never clears it, so any entries the caller puts in beforehand
		/// stay in it.
		/// </summary>
		public List<int> DialogSelectedChannelTabelIndexes
		{
			get
			{
				return this._selectedChannelIndexes;
			}
			set
			{
				this._selectedChannelIndexes = value;
			}
		}

		/// <summary>
		/// Starts at the full range when the grid is filled and takes the band's begin value on OK.
		/// After Cancel it keeps the full-range value.
		/// </summary>
		public double DialogSelectedRangeMin
		{
			get
			{
				return this._dialogSelectedRangeMin;
			}
			set
			{
				this._dialogSelectedRangeMin = value;
			}
		}

		public double DialogSelectedRangeMax
		{
			get
			{
				return this._dialogSelectedRangeMax;
			}
			set
			{
				this._dialogSelectedRangeMax = value;
			}
		}

		/// <summary>
		/// True when the last preview refresh found as many selected rows as the grid has rows.
		/// </summary>
		public bool FullSelection
		{
			get
			{
				return this._fullSelection;
			}
		}

		/// <summary>
		/// The order of calls matters here. The chart must exist before the grid fill. The grid
		/// fill computes _fullRangeMin and _fullRangeMax, and CreateRangeBandAndMarkers then uses
		/// those values to place the band and the markers. When no data has been read, the chart
		/// panel is collapsed and the chart is never created.
		/// </summary>
		public TimeRangeSelector(PartClass _Parte_in, int _PartIndex_in, int _pointCountLimit_in)
		{
			this.InitializeComponent();
			this._fullSelection = false;
			this._partClass = _Parte_in;
			this._partIndex = _PartIndex_in;
			if (this._partClass.dataHaveAlreadyBeenRead)
			{
				this._createOrResetChart();
				this.splitContainer2.Panel2Collapsed = false;
			}
			else
			{
				this.splitContainer2.Panel2Collapsed = true;
			}
			this.outlook.Visible = true;
			// Convert.ToUInt32 throws OverflowException for a negative limit.
			this._pointCountLimit = Convert.ToUInt32(_pointCountLimit_in);
			this.Text = LanguageAndUIStaticClass.VoceDiDatabaseMenu("Interface", "ChannelSelector_Title", null);
			this.okButton.Text = LanguageAndUIStaticClass.VoceDiDatabaseMenu("Interface", "OK_Button", null);
			this.cancelButton.Text = LanguageAndUIStaticClass.VoceDiDatabaseMenu("Interface", "Cancel_Button", null);
			this.buttonSelectAll.Text = LanguageAndUIStaticClass.VoceDiDatabaseMenu("Interface", "SelectAll_Button", null);
			this.buttonSelectFullRange.Text = LanguageAndUIStaticClass.VoceDiDatabaseMenu("Interface", "SelectFullRange_Button", null);
			LanguageAndUIStaticClass.MacroCaricaLinguaForm(this, "", false, ProjectLibrary.screenBasedMultiplier);
			this._resetGridAndCursorsValuesAndRecreateGridRows();
			if (this._partClass.dataHaveAlreadyBeenRead)
			{
				this.CreateRangeBandAndMarkers();
				this.AddMarkerBands();
			}
			this.SetSelectionHandling(true);
			// Sums the sample counts of every row. For example, with a limit of 100 000 000 and
			// three channels of 40 000 000 samples each, the total of 120 000 000 leaves Select
			// All disabled.
			this.buttonSelectAll.Enabled = this.GetTotalSampleCount() <= (long)this._pointCountLimit;
			// The timer's ticks do nothing until the form has painted once. See refreshTimer_Tick.
			this.refreshTimer.Enabled = true;
		}

		/// <summary>
		/// Each call creates a new chart and sets it up inside a BeginUpdate/EndUpdate pair. Mouse
		/// zoom, pan, wheel zoom and the legend are all turned off, so the range band and its
		/// markers are the only interactive elements.
		/// </summary>
		private void _createOrResetChart()
		{
			this.PreviewChart = new Charting.LightningChart();
			this.PreviewChart.Visible = false;
			this.PreviewChart.BeginUpdate();
			this.PreviewChart.ViewXY.SampleDataSeries.Clear();
			this.PreviewChart.Parent = this.ChartLayout;
			this.ChartLayout.SetCellPosition(this.PreviewChart, new TableLayoutPanelCellPosition(1, 1));
			this.PreviewChart.Dock = DockStyle.Fill;
			this.PreviewChart.Name = "PreviewChart";
			this.PreviewChart.Title.Text = "";
			this.PreviewChart.ViewXY.AxisLayout.YAxisAutoPlacement = Charting.YAxisAutoPlacement.None;
			this.PreviewChart.ViewXY.YAxes[0].Title.Visible = false;
			AxisX axisX = this.PreviewChart.ViewXY.XAxes[0];
			axisX.ScrollMode = Charting.XAxisScrollMode.None;
			axisX.AutoFormatLabels = true;
			axisX.Title.Visible = false;
			axisX.AutoDivSpacing = true;
			axisX.LabelsAngle = 0.0;
			axisX.ValueType = Charting.AxisValueType.Number;
			this.PreviewChart.ViewXY.Bands.Clear();
			this.PreviewChart.ViewXY.ChartEventMarkers.Clear();
			this.PreviewChart.ViewXY.DropOldEventMarkers = false;
			this.PreviewChart.ViewXY.DropOldSeriesData = false;
			this.PreviewChart.ViewXY.ZoomPanOptions.DevicePrimaryButtonAction = Charting.UserInteractiveDeviceButtonAction.None;
			this.PreviewChart.ViewXY.ZoomPanOptions.DeviceSecondaryButtonAction = Charting.UserInteractiveDeviceButtonAction.None;
			this.PreviewChart.ViewXY.ZoomPanOptions.RightToLeftZoomAction = Charting.RightToLeftZoomActionXY.NoAction;
			this.PreviewChart.ViewXY.ZoomPanOptions.WheelZooming = Charting.WheelZooming.Off;
			this.PreviewChart.ViewXY.LegendBoxes[0].Visible = false;
			this.PreviewChart.ViewXY.LineSeriesCursors.Clear();
			this.PreviewChart.RenderOptions.AntiAliasLevel = 0U;
			this.PreviewChart.RenderOptions.LineAAType2D = Charting.LineAntiAliasingType.Normal;
			this.PreviewChart.Visible = true;
			this.PreviewChart.EndUpdate();
		}

		/// <summary>
		/// Translates the column headers, then rebuilds every grid row from the part's Channels
		/// table. While it goes, it widens _fullRangeMin and _fullRangeMax to cover all managed
		/// channels.
		/// </summary>
		private void _resetGridAndCursorsValuesAndRecreateGridRows()
		{
			if (this.superGridControl.PrimaryGrid.Columns.Contains("ChannelDisplayNameSuperC"))
			{
				this.superGridControl.PrimaryGrid.Columns["ChannelDisplayNameSuperC"].HeaderText = LanguageAndUIStaticClass.Tr("ChName");
			}
			if (this.superGridControl.PrimaryGrid.Columns.Contains("ChannelNameSuperC"))
			{
				this.superGridControl.PrimaryGrid.Columns["ChannelNameSuperC"].HeaderText = LanguageAndUIStaticClass.Tr("ChFactoryName");
			}
			if (this.superGridControl.PrimaryGrid.Columns.Contains("DeviceNameSuperC"))
			{
				this.superGridControl.PrimaryGrid.Columns["DeviceNameSuperC"].HeaderText = LanguageAndUIStaticClass.Tr("ChDeviceName");
			}
			if (this.superGridControl.PrimaryGrid.Columns.Contains("IDSymbolSuperC"))
			{
				this.superGridControl.PrimaryGrid.Columns["IDSymbolSuperC"].HeaderText = LanguageAndUIStaticClass.Tr("ChIDSymbol");
			}
			if (this.superGridControl.PrimaryGrid.Columns.Contains("MinimumSuperC"))
			{
				this.superGridControl.PrimaryGrid.Columns["MinimumSuperC"].HeaderText = LanguageAndUIStaticClass.Tr("Minimum_YAxis");
			}
			if (this.superGridControl.PrimaryGrid.Columns.Contains("MaximumSuperC"))
			{
				this.superGridControl.PrimaryGrid.Columns["MaximumSuperC"].HeaderText = LanguageAndUIStaticClass.Tr("Maximum_YAxis");
			}
			if (this.superGridControl.PrimaryGrid.Columns.Contains("MinimumValueSuperC"))
			{
				this.superGridControl.PrimaryGrid.Columns["MinimumValueSuperC"].HeaderText = LanguageAndUIStaticClass.Tr("Minimum_Value");
			}
			if (this.superGridControl.PrimaryGrid.Columns.Contains("MaximumValueSuperC"))
			{
				this.superGridControl.PrimaryGrid.Columns["MaximumValueSuperC"].HeaderText = LanguageAndUIStaticClass.Tr("Maximum_Value");
			}
			if (this.superGridControl.PrimaryGrid.Columns.Contains("SamplingRateSuperC"))
			{
				this.superGridControl.PrimaryGrid.Columns["SamplingRateSuperC"].HeaderText = "Hz";
				this.superGridControl.PrimaryGrid.Columns["SamplingRateSuperC"].Visible = false;
			}
			if (this.superGridControl.PrimaryGrid.Columns.Contains("UnitSuperC"))
			{
				this.superGridControl.PrimaryGrid.Columns["UnitSuperC"].HeaderText = LanguageAndUIStaticClass.Tr("Unit");
			}
			// The value and axis-limit columns are shown only when sample data is loaded.
			this.superGridControl.PrimaryGrid.Columns["MinimumValueSuperC"].Visible = this._partClass.dataHaveAlreadyBeenRead;
			this.superGridControl.PrimaryGrid.Columns["MaximumValueSuperC"].Visible = this._partClass.dataHaveAlreadyBeenRead;
			this.superGridControl.PrimaryGrid.Columns["MinimumSuperC"].Visible = this._partClass.dataHaveAlreadyBeenRead;
			this.superGridControl.PrimaryGrid.Columns["MaximumSuperC"].Visible = this._partClass.dataHaveAlreadyBeenRead;
			this.superGridControl.PrimaryGrid.Columns["SamplingRateSuperC"].Visible = false;
			this.superGridControl.PrimaryGrid.Rows.Clear();
			int channelCount = this._partClass.Channels.Rows.Count;
			List<GridRow> rows = new List<GridRow>();
			for (int i = 0; i < channelCount; i++)
			{
				if ((bool)this._partClass.Channels.Rows[i]["Managed"])
				{
					// The range check runs before the name test, so the marker channel's times
					// also widen the full range.
					if (this._partClass.dataHaveAlreadyBeenRead)
					{
						double firstTime = 0.0;
						double lastTime = 0.0;
						// Reads the first and last time samples of the channel. For example, a
						// channel spanning 0–10 s and another spanning 2–12 s give a full range of
						// 0–12.
						int itemCount = this._partClass.CanaleTempi[i].ItemCount;
						this._partClass.CanaleTempi[i].GetValue(0, ref firstTime);
						this._partClass.CanaleTempi[i].GetValue(itemCount - 1, ref lastTime);
						if (firstTime < this._fullRangeMin)
						{
							this._fullRangeMin = firstTime;
						}
						if (lastTime > this._fullRangeMax)
						{
							this._fullRangeMax = lastTime;
						}
					}
					if (!((string)this._partClass.Channels.Rows[i]["Name"] == "MARKER@ELVENO"))
					{
						string channelName = (string)this._partClass.Channels.Rows[i]["Name"];
						string displayName = (string)this._partClass.Channels.Rows[i]["DisplayName"];
						// An empty display name falls back to the factory channel name.
						if (displayName == "")
						{
							displayName = channelName;
						}
						string deviceName = (string)this._partClass.Channels.Rows[i]["DeviceName"];
						string idSymbol = ProjectLibrary.FromBase64((string)this._partClass.Channels.Rows[i]["IDSymbolBase64"]);
						GridRow gridRow = this.superGridControl.PrimaryGrid.NewRow();
						// The value order must match the column order added in
						// InitializeComponent: Index, DisplayName, Name, Minimum, MinimumValue,
						// MaximumValue, Maximum, Unit, SamplingRate, DeviceName, IDSymbol,
						// SampleCount.
						gridRow = new GridRow(new object[]
						{
							i,
							displayName,
							channelName,
							Convert.ToDouble(this._partClass.Channels.Rows[i]["Minimum"]),
							Convert.ToDouble(this._partClass.Channels.Rows[i]["MinimumValue"]),
							Convert.ToDouble(this._partClass.Channels.Rows[i]["MaximumValue"]),
							Convert.ToDouble(this._partClass.Channels.Rows[i]["Maximum"]),
							Convert.ToString(this._partClass.Channels.Rows[i]["Unit"]),
							Convert.ToDouble(this._partClass.Channels.Rows[i]["AverageSamplingRate"]),
							deviceName,
							idSymbol,
							Convert.ToDouble(this._partClass.Channels.Rows[i]["DataRecordCount"])
						});
						rows.Add(gridRow);
					}
				}
			}
			this.superGridControl.PrimaryGrid.Rows.AddRange(rows);
			// The ranges are seeded only when at least one row exists. With no rows, the dialog
			// range properties stay at 0.
			if (this.superGridControl.PrimaryGrid.Rows.Count > 0)
			{
				this._selectedRangeMin = this._fullRangeMin;
				this._selectedRangeMax = this._fullRangeMax;
				this._dialogSelectedRangeMin = this._fullRangeMin;
				this._dialogSelectedRangeMax = this._fullRangeMax;
			}
		}

		private void okButton_Click(object sender, EventArgs e)
		{
			// _selectedRange holds what band_ValuesChanged last copied from the band, or the full
			// range if the band was never moved.
			this._dialogSelectedRangeMin = this._selectedRangeMin;
			this._dialogSelectedRangeMax = this._selectedRangeMax;
			foreach (object obj in this.superGridControl.PrimaryGrid.SelectedRows)
			{
				if (obj != null)
				{
					GridRow gridRow = obj as GridRow;
					if (gridRow != null)
					{
						// IndexSuperC is a hidden column holding the Channels table index written
						// during the grid fill.
						this.DialogSelectedChannelTabelIndexes.Add((int)gridRow.Cells["IndexSuperC"].Value);
					}
				}
			}
			// okButton has DialogResult.OK set in the designer, so closing here reports OK to a
			// ShowDialog caller.
			base.Close();
		}

		private void cancelButton_Click(object sender, EventArgs e)
		{
			base.Close();
		}

		private void buttonSelectAll_Click(object sender, EventArgs e)
		{
			// Disables the whole form while selection and the preview rebuild run synchronously,
			// so no clicks arrive in between.
			this.Enabled = false;
			this.SelectAllRows();
			this.Enabled = true;
		}

		/// <summary>
		/// Disabling both detaches the handler and disables the grid. Enabling attaches the handler
		/// only when the flag says it is detached, which keeps it from being subscribed twice and
		/// avoids double refreshes.
		/// </summary>
		private void SetSelectionHandling(bool enable)
		{
			if (!enable)
			{
				this.superGridControl.Enabled = false;
				this.superGridControl.SelectionChanged -= this.superGridControl_SelectionChanged;
			}
			else if (!this._selectionHandlerAttached)
			{
				this.superGridControl.SelectionChanged += this.superGridControl_SelectionChanged;
				this.superGridControl.Enabled = true;
			}
			this._selectionHandlerAttached = enable;
		}

		/// <summary>
		/// Detaches the handler before SelectAll so that the whole selection triggers a single
		/// explicit RefreshPreview rather than one per change event.
		/// </summary>
		private void SelectAllRows()
		{
			this.SetSelectionHandling(false);
			this.superGridControl.PrimaryGrid.SelectAll();
			this.RefreshPreview();
			this.SetSelectionHandling(true);
		}

		private void superGridControl_SelectionChanged(object sender, GridEventArgs e)
		{
			// The grid is disabled only while the handler is detached, so this check skips events
			// raised during that window.
			if (this.superGridControl.Enabled)
			{
				this.RefreshPreview();
			}
		}

		/// <summary>
		/// Rebuilds the preview from scratch. It drops all series and Y axes, resets the X axis to
		/// the full range, and adds one series per selected row through AddChannelSeries. Grid work
		/// and the summary also run when no data is loaded; only the chart steps are skipped.
		/// </summary>
		private void RefreshPreview()
		{
			if (this._partClass.dataHaveAlreadyBeenRead)
			{
				this.PreviewChart.BeginUpdate();
				this.PreviewChart.ViewXY.PointLineSeries.Clear();
				this.PreviewChart.ViewXY.YAxes.Clear();
				this.PreviewChart.ViewXY.XAxes[0].SetRange(this._fullRangeMin, this._fullRangeMax);
			}
			bool showProgress = false;
			// For more than 10 selected rows, the progress bar temporarily replaces the Select All
			// button. Its maximum is the number of selected rows, and it advances once per row.
			if (this.superGridControl.PrimaryGrid.SelectedRowCount > 10)
			{
				showProgress = true;
			}
			if (showProgress)
			{
				this.progressBarSelectAllProgress.Value = 0;
				this.progressBarSelectAllProgress.Maximum = this.superGridControl.PrimaryGrid.SelectedRowCount;
				this.splitContainerSelectAll.Panel2Collapsed = false;
				this.splitContainerSelectAll.Panel1Collapsed = true;
				this.splitContainerSelectAll.Refresh();
			}
			int selectedCount = 0;
			List<PointLineSeries> seriesList = new List<PointLineSeries>();
			foreach (object obj in this.superGridControl.PrimaryGrid.SelectedRows)
			{
				if (obj != null)
				{
					GridRow gridRow = obj as GridRow;
					if (gridRow != null)
					{
						int channelIndex = (int)gridRow.Cells["IndexSuperC"].Value;
						if (this._partClass.dataHaveAlreadyBeenRead)
						{
							this.AddChannelSeries(channelIndex, ref seriesList);
						}
						selectedCount++;
						if (showProgress)
						{
							this.progressBarSelectAllProgress.Value = selectedCount;
							this.progressBarSelectAllProgress.Refresh();
						}
					}
				}
			}
			if (this._partClass.dataHaveAlreadyBeenRead)
			{
				// The chart is hidden when no rows are selected.
				this.PreviewChart.Visible = (selectedCount > 0);
				// Series are gathered in a list and added in one call, still inside the
				// BeginUpdate block.
				this.PreviewChart.ViewXY.PointLineSeries.AddRange(seriesList);
				this.PreviewChart.EndUpdate();
			}
			this.UpdateSelectionSummary();
			if (showProgress)
			{
				this.progressBarSelectAllProgress.Value = 0;
				this.splitContainerSelectAll.Panel1Collapsed = false;
				this.splitContainerSelectAll.Panel2Collapsed = true;
				this.splitContainerSelectAll.Refresh();
			}
			this._fullSelection = (this.superGridControl.PrimaryGrid.SelectedRowCount == this.superGridControl.PrimaryGrid.Rows.Count);
		}

		/// <summary>
		/// Sums SampleCountSuperC, which holds the channel's DataRecordCount, over every grid row,
		/// whether or not it is selected.
		/// </summary>
		private long GetTotalSampleCount()
		{
			long total = 0L;
			foreach (object obj in this.superGridControl.PrimaryGrid.Rows)
			{
				if (obj != null)
				{
					GridRow gridRow = obj as GridRow;
					if (gridRow != null)
					{
						int sampleCount = Convert.ToInt32(gridRow.Cells["SampleCountSuperC"].Value);
						total += (uint)sampleCount;
					}
				}
			}
			return total;
		}

		/// <summary>
		/// Counts the selected rows and their samples. Each channel counts in full, whatever the
		/// band range, so moving the band does not change these numbers.
		/// </summary>
		private void UpdateSelectionSummary()
		{
			int selectedChannelCount = 0;
			ulong selectedPointCount = 0UL;
			foreach (object obj in this.superGridControl.PrimaryGrid.SelectedRows)
			{
				if (obj != null)
				{
					GridRow gridRow = obj as GridRow;
					if (gridRow != null)
					{
						selectedChannelCount++;
						int sampleCount = Convert.ToInt32(gridRow.Cells["SampleCountSuperC"].Value);
						selectedPointCount += (uint)sampleCount;
					}
				}
			}
			// Uses en-US number format with a space as the group separator and no decimals, so
			// 1234567 prints as "1 234 567".
			NumberFormatInfo numberFormat = new CultureInfo("en-US", false).NumberFormat;
			numberFormat.NumberGroupSeparator = " ";
			numberFormat.NumberDecimalDigits = 0;
			string[] replaceWords = new string[]
			{
				selectedChannelCount.ToString("N", numberFormat),
				selectedPointCount.ToString("N", numberFormat),
				this._pointCountLimit.ToString("N", numberFormat)
			};
			// The language entry receives three replacements: the channel count, the point count
			// and the limit.
			this.outlook.Text = LanguageAndUIStaticClass.VoceDiDatabaseMenu("Interface", "ChannelAndPointCount", replaceWords);
			if (selectedPointCount > this._pointCountLimit)
			{
				this.outlook.BackColor = ControlPaint.Light(Color.Red);
			}
			else
			{
				this.outlook.BackColor = Color.LightGreen;
			}
			// OK needs at least one selected channel and a point count no greater than the limit.
			// A count exactly equal to the limit is accepted.
			this.okButton.Enabled = (selectedChannelCount > 0 && selectedPointCount <= this._pointCountLimit);
		}

		/// <summary>
		/// Adds the selection band as Bands[0], together with the begin marker as
		/// ChartEventMarkers[0] and the end marker as ChartEventMarkers[1]. The marker and band
		/// handlers and the timer all rely on these indexes, so this must run before AddMarkerBands
		/// adds further bands.
		/// </summary>
		private void CreateRangeBandAndMarkers()
		{
			if (!this._partClass.dataHaveAlreadyBeenRead)
			{
				return;
			}
			Band band = new Band();
			// The band fill uses an alpha of 60, so the series behind it stay visible.
			band.Fill.Color = Color.FromArgb(60, 130, 130, 255);
			band.Fill.GradientColor = Color.FromArgb(60, 130, 130, 180);
			band.BorderColor = Color.Orange;
			band.BorderWidth = 1.0;
			band.ValueBegin = this._fullRangeMin;
			band.ValueEnd = this._fullRangeMax;
			band.ValuesChanged += this.band_ValuesChanged;
			band.Tag = "";
			this.PreviewChart.ViewXY.Bands.Add(band);
			int symbolWidth = 14;
			int symbolHeight = 24;
			this.PreviewChart.ViewXY.ChartEventMarkers.Clear();
			ChartEventMarker beginMarker = new ChartEventMarker();
			beginMarker.VerticalPosition = Charting.ChartEventMarkerVerticalPosition.TopOutsideGraph;
			beginMarker.Symbol.BitmapImage = Properties.Resources.bluebar24;
			beginMarker.Symbol.BitmapAlphaLevel = 200;
			beginMarker.Symbol.BitmapImageTintColor = Color.FromArgb(255, 150, 255, 150);
			beginMarker.Highlight = Charting.Highlight.Blink;
			beginMarker.Symbol.Shape = Charting.Shape.Bitmap;
			beginMarker.Symbol.Width = (double)symbolWidth;
			beginMarker.Symbol.Height = (double)symbolHeight;
			beginMarker.Offset.X = 0;
			beginMarker.Label.Shadow.Style = Charting.TextShadowStyle.HighContrast;
			beginMarker.Label.HorizontalAlign = Charting.AlignmentHorizontal.Right;
			beginMarker.XValue = this._fullRangeMin;
			// The "0.##" format keeps up to two decimals: 12.3456 shows as "12.35" and 5.0 as "5".
			beginMarker.Label.Text = this._fullRangeMin.ToString("0.##");
			beginMarker.PositionChanged += this.chartEventMarker_PositionChanged;
			this.PreviewChart.ViewXY.ChartEventMarkers.Add(beginMarker);
			ChartEventMarker endMarker = new ChartEventMarker();
			endMarker.VerticalPosition = Charting.ChartEventMarkerVerticalPosition.TopOutsideGraph;
			endMarker.Symbol.BitmapImage = Properties.Resources.bluebar24;
			endMarker.Symbol.BitmapAlphaLevel = 200;
			endMarker.Symbol.BitmapImageTintColor = Color.FromArgb(255, 150, 255, 150);
			endMarker.Highlight = Charting.Highlight.Blink;
			endMarker.Symbol.Shape = Charting.Shape.Bitmap;
			// The end marker uses the same bitmap as the begin marker, rotated 180 degrees.
			endMarker.Symbol.Angle = 180.0;
			endMarker.Symbol.Width = (double)symbolWidth;
			endMarker.Symbol.Height = (double)symbolHeight;
			endMarker.Offset.X = 0;
			endMarker.Label.Shadow.Style = Charting.TextShadowStyle.HighContrast;
			endMarker.Label.HorizontalAlign = Charting.AlignmentHorizontal.Right;
			endMarker.XValue = this._fullRangeMax;
			endMarker.Label.Text = this._fullRangeMax.ToString("0.##");
			endMarker.PositionChanged += this.chartEventMarker_PositionChanged;
			this.PreviewChart.ViewXY.ChartEventMarkers.Add(endMarker);
		}

		/// <summary>
		/// Clamps the dragged marker so the begin marker cannot pass the band's end and the end
		/// marker cannot pass the band's begin, then moves the matching band edge. For example,
		/// with a band of 2–8, dragging the begin marker to 9 sets it to 8 and gives a band of 8–8.
		/// Changing the band fires band_ValuesChanged, which records the selection and relabels the
		/// markers.
		/// </summary>
		private void chartEventMarker_PositionChanged(object sender, PositionChangedChartEventMarkerEventArgs e)
		{
			if (!this._partClass.dataHaveAlreadyBeenRead)
			{
				return;
			}
			this.PreviewChart.BeginUpdate();
			if (sender == this.PreviewChart.ViewXY.ChartEventMarkers[0])
			{
				if (this.PreviewChart.ViewXY.ChartEventMarkers[0].XValue > this.PreviewChart.ViewXY.Bands[0].ValueEnd)
				{
					this.PreviewChart.ViewXY.ChartEventMarkers[0].XValue = this.PreviewChart.ViewXY.Bands[0].ValueEnd;
				}
				this.PreviewChart.ViewXY.Bands[0].ValueBegin = this.PreviewChart.ViewXY.ChartEventMarkers[0].XValue;
			}
			else if (sender == this.PreviewChart.ViewXY.ChartEventMarkers[1])
			{
				if (this.PreviewChart.ViewXY.ChartEventMarkers[1].XValue < this.PreviewChart.ViewXY.Bands[0].ValueBegin)
				{
					this.PreviewChart.ViewXY.ChartEventMarkers[1].XValue = this.PreviewChart.ViewXY.Bands[0].ValueBegin;
				}
				this.PreviewChart.ViewXY.Bands[0].ValueEnd = this.PreviewChart.ViewXY.ChartEventMarkers[1].XValue;
			}
			((ChartEventMarker)sender).ResetLocation();
			this.PreviewChart.EndUpdate();
		}

		/// <summary>
		/// Keeps the band from being inverted by pulling begin down to end. It then copies the band
		/// edges into _selectedRange, moves both markers onto the edges with updated labels, and
		/// refreshes the summary.
		/// </summary>
		private void band_ValuesChanged(object sender, ValuesChangedEventArgs e)
		{
			if (!this._partClass.dataHaveAlreadyBeenRead)
			{
				return;
			}
			if (this.PreviewChart.ViewXY.Bands[0].ValueEnd < this.PreviewChart.ViewXY.Bands[0].ValueBegin)
			{
				this.PreviewChart.ViewXY.Bands[0].ValueBegin = this.PreviewChart.ViewXY.Bands[0].ValueEnd;
			}
			this._selectedRangeMin = this.PreviewChart.ViewXY.Bands[0].ValueBegin;
			this._selectedRangeMax = this.PreviewChart.ViewXY.Bands[0].ValueEnd;
			if (this.PreviewChart.ViewXY.ChartEventMarkers.Count > 0)
			{
				this.PreviewChart.ViewXY.ChartEventMarkers[0].XValue = this._selectedRangeMin;
				this.PreviewChart.ViewXY.ChartEventMarkers[1].XValue = this._selectedRangeMax;
				this.PreviewChart.ViewXY.ChartEventMarkers[0].Label.Text = this._selectedRangeMin.ToString("0.##");
				this.PreviewChart.ViewXY.ChartEventMarkers[1].Label.Text = this._selectedRangeMax.ToString("0.##");
			}
			this.UpdateSelectionSummary();
		}

		/// <summary>
		/// Draws shaded bands for each run of marker-channel samples whose value converts to 1. A
		/// band opens at the first such sample and closes at the time of the next sample that is
		/// not 1. A run still open at the end closes at the last time. For example, values
		/// 0,1,1,0,1 at times 0–4 give bands 1–3 and 4–4.
		/// </summary>
		private void AddMarkerBands()
		{
			int channelCount = this._partClass.Channels.Rows.Count;
			for (int i = 0; i < channelCount; i++)
			{
				if ((bool)this._partClass.Channels.Rows[i]["Managed"] && (string)this._partClass.Channels.Rows[i]["Name"] == "MARKER@ELVENO")
				{
					double[] times = new double[0];
					if (!this._partClass.CanaleTempi[i].GetValues(ref times))
					{
						// A failed read shows a message and stops processing the remaining
						// channels.
						MessageBox.Show("Out of memory!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
						return;
					}
					double[] values = new double[0];
					if (!this._partClass.CoordinatePuntiCanale[i].GetValues(ref values))
					{
						MessageBox.Show("Out of memory!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
						return;
					}
					int pointCount = times.Length;
					bool bandOpen = false;
					Band band = null;
					for (int j = 0; j < pointCount; j++)
					{
						if (MathModule.DoubleToInt32(values[j]) == 1)
						{
							if (!bandOpen)
							{
								band = new Band();
								band.SetHighlight();
								// These bands are display-only; only Bands[0] responds to the
								// user.
								band.AllowUserInteraction = false;
								band.Fill.GradientDirection = 1.0;
								band.Fill.Color = Color.FromArgb(50, Color.Blue);
								band.Fill.GradientColor = Color.FromArgb(50, Color.AliceBlue);
								band.ValueBegin = times[j];
								bandOpen = true;
							}
						}
						else if (bandOpen)
						{
							band.ValueEnd = times[j];
							this.PreviewChart.ViewXY.Bands.Add(band);
							bandOpen = false;
						}
					}
					if (bandOpen)
					{
						band.ValueEnd = times[pointCount - 1];
						this.PreviewChart.ViewXY.Bands.Add(band);
						bandOpen = false;
					}
				}
			}
		}

		/// <summary>
		/// Builds one preview series for a channel. The series gets its own hidden Y axis scaled to
		/// the channel's Minimum and Maximum, so channels with different units overlay each other
		/// across the full chart height.
		/// </summary>
		private void AddChannelSeries(int channelIndex, ref List<PointLineSeries> seriesList)
		{
			if (!this._partClass.dataHaveAlreadyBeenRead)
			{
				return;
			}
			int index = channelIndex;
			if ((bool)this._partClass.Channels.Rows[index]["Managed"] && !((string)this._partClass.Channels.Rows[index]["Name"] == "MARKER@ELVENO"))
			{
				double[] times = new double[0];
				if (!this._partClass.CanaleTempi[index].GetValues(ref times))
				{
					MessageBox.Show("Out of memory!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				}
				double[] values = new double[0];
				if (!this._partClass.CoordinatePuntiCanale[index].GetValues(ref values))
				{
					MessageBox.Show("Out of memory!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
				}
				AxisY yAxis = new AxisY(this.PreviewChart.ViewXY);
				yAxis.Visible = false;
				AxisY seriesYAxis = yAxis;
				seriesYAxis.SetRange(Convert.ToDouble(this._partClass.Channels.Rows[index]["Minimum"]), Convert.ToDouble(this._partClass.Channels.Rows[index]["Maximum"]));
				seriesYAxis.Units.Visible = false;
				this.PreviewChart.ViewXY.YAxes.Add(seriesYAxis);
				// The colour comes from the channel index, so a channel keeps the same colour on
				// every refresh.
				Color color = ProjectLibrary.GetColorFromIndex(index, ElneTix.CommonEnums.SIDE.MAIN);
				PointLineSeries pointLineSeries = null;
				try
				{
					pointLineSeries = new PointLineSeries(this.PreviewChart.ViewXY, this.PreviewChart.ViewXY.XAxes[0], seriesYAxis);
					pointLineSeries.LineStyle.Color = color;
					pointLineSeries.LineStyle.Width = 1.0;
					int valueCount = values.Length;
					// Decimates to about one point per pixel of chart width using integer
					// division. For example, 10 050 values at 400 px gives a step of 25, a
					// usedCount of 10 000 and 400 points, and the last 50 values are not drawn.
					// For 300 values, the step is raised to 1 and all 300 are drawn.
					int step = valueCount / this.PreviewChart.Width;
					if (step < 1)
					{
						step = 1;
					}
					int usedCount;
					if (step == 1)
					{
						usedCount = valueCount;
					}
					else
					{
						usedCount = this.PreviewChart.Width * step;
						while (usedCount > valueCount)
						{
							usedCount -= step;
						}
					}
					Charting.SeriesPoint[] points = new Charting.SeriesPoint[usedCount / step];
					int pointIndex = -1;
					for (int i = 0; i < usedCount; i += step)
					{
						pointIndex++;
						// Times are read at the same indices as the values.
						points[pointIndex].X = times[i];
						points[pointIndex].Y = values[i];
					}
					pointLineSeries.Points = points;
					seriesList.Add(pointLineSeries);
				}
				catch
				{
				}
			}
		}

		/// <summary>
		/// Stops the timer and detaches the selection handler before the chart reference is
		/// cleared, so neither the tick nor a selection event reaches the chart afterwards.
		/// </summary>
		private void TimeRangeSelector_FormClosing(object sender, FormClosingEventArgs e)
		{
			this.refreshTimer.Enabled = false;
			this.SetSelectionHandling(false);
			this.PreviewChart = null;
		}

		/// <summary>
		/// Setting the band edges fires band_ValuesChanged, which moves the markers and updates the
		/// selected range.
		/// </summary>
		private void buttonSelectFullRange_Click(object sender, EventArgs e)
		{
			if (!this._partClass.dataHaveAlreadyBeenRead)
			{
				return;
			}
			this.PreviewChart.ViewXY.Bands[0].ValueBegin = this._fullRangeMin;
			this.PreviewChart.ViewXY.Bands[0].ValueEnd = this._fullRangeMax;
		}

		/// <summary>
		/// Sets the flag that refreshTimer_Tick waits for.
		/// </summary>
		private void TimeRangeSelector_Paint(object sender, PaintEventArgs e)
		{
			this._painted = true;
		}

		/// <summary>
		/// Runs every 150 ms. After the first paint it selects all rows once, if none are selected,
		/// so the initial preview is built after the form is visible. On every tick it then
		/// re-clamps both markers against the band and enables Cancel, which the designer leaves
		/// disabled.
		/// </summary>
		private void refreshTimer_Tick(object sender, EventArgs e)
		{
			if (this._painted)
			{
				if (!this._initialSelectionDone)
				{
					this._initialSelectionDone = true;
					if (this.superGridControl.PrimaryGrid.Rows.Count > 0 && this.superGridControl.PrimaryGrid.SelectedRowCount == 0)
					{
						this.SelectAllRows();
					}
				}
				if (this._partClass.dataHaveAlreadyBeenRead)
				{
					if (this.PreviewChart.ViewXY.ChartEventMarkers[0].XValue > this.PreviewChart.ViewXY.Bands[0].ValueEnd)
					{
						this.PreviewChart.ViewXY.ChartEventMarkers[0].XValue = this.PreviewChart.ViewXY.Bands[0].ValueEnd;
					}
					if (this.PreviewChart.ViewXY.ChartEventMarkers[1].XValue < this.PreviewChart.ViewXY.Bands[0].ValueBegin)
					{
						this.PreviewChart.ViewXY.ChartEventMarkers[1].XValue = this.PreviewChart.ViewXY.Bands[0].ValueBegin;
					}
				}
				if (!this.cancelButton.Enabled)
				{
					this.cancelButton.Enabled = true;
				}
			}
		}

		/// <summary>
		/// Recurses through a group's first child until it reaches a row, then selects that row. An
		/// element that is neither a row nor a group is ignored.
		/// </summary>
		private void SelectFirstRow(object element)
		{
			GridRow gridRow = element as GridRow;
			if (gridRow != null)
			{
				gridRow.IsSelected = true;
				return;
			}
			GridGroup gridGroup = element as GridGroup;
			if (gridGroup != null)
			{
				this.SelectFirstRow(gridGroup.Rows[0]);
			}
		}

		private void outlook_Click(object sender, EventArgs e)
		{
		}

		/// <summary>
		/// The components container owns refreshTimer, so disposing it also disposes the timer.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Designer layout code. The grid columns are added here in the order that the row arrays
		/// built in the grid fill depend on. okButton and cancelButton start disabled.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new Container();
			ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(TimeRangeSelector));
			this.MainLayout = new TableLayoutPanel();
			this.commandLayout = new TableLayoutPanel();
			this.okButton = new Button();
			this.cancelButton = new Button();
			this.outlook = new Label();
			this.splitContainer2 = new SplitContainer();
			this.GridLayout = new TableLayoutPanel();
			this.splitContainerSelectAll = new SplitContainer();
			this.buttonSelectAll = new Button();
			this.progressBarSelectAllProgress = new ProgressBar();
			this.superGridControl = new SuperGridControl();
			this.IndexSuperC = new GridColumn();
			this.ChannelDisplayNameSuperC = new GridColumn();
			this.ChannelNameSuperC = new GridColumn();
			this.MinimumSuperC = new GridColumn();
			this.MinimumValueSuperC = new GridColumn();
			this.MaximumValueSuperC = new GridColumn();
			this.MaximumSuperC = new GridColumn();
			this.UnitSuperC = new GridColumn();
			this.SamplingRateSuperC = new GridColumn();
			this.DeviceNameSuperC = new GridColumn();
			this.IDSymbolSuperC = new GridColumn();
			this.SampleCountSuperC = new GridColumn();
			this.ChartLayout = new TableLayoutPanel();
			this.buttonSelectFullRange = new Button();
			this.refreshTimer = new System.Windows.Forms.Timer(this.components);
			this.MainLayout.SuspendLayout();
			this.commandLayout.SuspendLayout();
			((ISupportInitialize)this.splitContainer2).BeginInit();
			this.splitContainer2.Panel1.SuspendLayout();
			this.splitContainer2.Panel2.SuspendLayout();
			this.splitContainer2.SuspendLayout();
			this.GridLayout.SuspendLayout();
			((ISupportInitialize)this.splitContainerSelectAll).BeginInit();
			this.splitContainerSelectAll.Panel1.SuspendLayout();
			this.splitContainerSelectAll.Panel2.SuspendLayout();
			this.splitContainerSelectAll.SuspendLayout();
			this.ChartLayout.SuspendLayout();
			base.SuspendLayout();
			this.MainLayout.ColumnCount = 1;
			this.MainLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
			this.MainLayout.Controls.Add(this.commandLayout, 0, 1);
			this.MainLayout.Controls.Add(this.splitContainer2, 0, 0);
			this.MainLayout.Dock = DockStyle.Fill;
			this.MainLayout.Location = new Point(0, 0);
			this.MainLayout.Margin = new Padding(4);
			this.MainLayout.Name = "MainLayout";
			this.MainLayout.RowCount = 3;
			this.MainLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 96.81881f));
			this.MainLayout.RowStyles.Add(new RowStyle(SizeType.Absolute, 87f));
			this.MainLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 3.181189f));
			this.MainLayout.Size = new Size(1176, 768);
			this.MainLayout.TabIndex = 0;
			this.commandLayout.ColumnCount = 3;
			this.commandLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
			this.commandLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 225f));
			this.commandLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 225f));
			this.commandLayout.Controls.Add(this.okButton, 1, 0);
			this.commandLayout.Controls.Add(this.cancelButton, 2, 0);
			this.commandLayout.Controls.Add(this.outlook, 0, 0);
			this.commandLayout.Dock = DockStyle.Fill;
			this.commandLayout.Location = new Point(4, 663);
			this.commandLayout.Margin = new Padding(4);
			this.commandLayout.Name = "commandLayout";
			this.commandLayout.RowCount = 1;
			this.commandLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
			this.commandLayout.Size = new Size(1168, 79);
			this.commandLayout.TabIndex = 1;
			this.okButton.DialogResult = DialogResult.OK;
			this.okButton.Dock = DockStyle.Fill;
			this.okButton.Enabled = false;
			this.okButton.Location = new Point(722, 4);
			this.okButton.Margin = new Padding(4);
			this.okButton.Name = "okButton";
			this.okButton.Size = new Size(217, 71);
			this.okButton.TabIndex = 0;
			this.okButton.Text = "Ok";
			this.okButton.UseVisualStyleBackColor = true;
			this.okButton.Click += this.okButton_Click;
			this.cancelButton.Dock = DockStyle.Fill;
			this.cancelButton.Enabled = false;
			this.cancelButton.Location = new Point(947, 4);
			this.cancelButton.Margin = new Padding(4);
			this.cancelButton.Name = "cancelButton";
			this.cancelButton.Size = new Size(217, 71);
			this.cancelButton.TabIndex = 1;
			this.cancelButton.Text = "Cancel";
			this.cancelButton.UseVisualStyleBackColor = true;
			this.cancelButton.Click += this.cancelButton_Click;
			this.outlook.AutoSize = true;
			this.outlook.Dock = DockStyle.Fill;
			this.outlook.Location = new Point(4, 0);
			this.outlook.Margin = new Padding(4, 0, 4, 0);
			this.outlook.Name = "Outlook";
			this.outlook.Size = new Size(710, 79);
			this.outlook.TabIndex = 2;
			this.outlook.TextAlign = ContentAlignment.MiddleCenter;
			this.outlook.Click += this.outlook_Click;
			this.splitContainer2.Dock = DockStyle.Fill;
			this.splitContainer2.Location = new Point(4, 4);
			this.splitContainer2.Margin = new Padding(4);
			this.splitContainer2.Name = "splitContainer2";
			this.splitContainer2.Panel1.Controls.Add(this.GridLayout);
			this.splitContainer2.Panel2.Controls.Add(this.ChartLayout);
			this.splitContainer2.Size = new Size(1168, 651);
			this.splitContainer2.SplitterDistance = 728;
			this.splitContainer2.SplitterWidth = 6;
			this.splitContainer2.TabIndex = 2;
			this.GridLayout.ColumnCount = 1;
			this.GridLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
			this.GridLayout.Controls.Add(this.splitContainerSelectAll, 0, 0);
			this.GridLayout.Controls.Add(this.superGridControl, 0, 1);
			this.GridLayout.Dock = DockStyle.Fill;
			this.GridLayout.Location = new Point(0, 0);
			this.GridLayout.Margin = new Padding(0);
			this.GridLayout.Name = "GridLayout";
			this.GridLayout.RowCount = 2;
			this.GridLayout.RowStyles.Add(new RowStyle(SizeType.Absolute, 66f));
			this.GridLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
			this.GridLayout.RowStyles.Add(new RowStyle(SizeType.Absolute, 30f));
			this.GridLayout.Size = new Size(728, 651);
			this.GridLayout.TabIndex = 0;
			this.splitContainerSelectAll.Dock = DockStyle.Fill;
			this.splitContainerSelectAll.Location = new Point(0, 0);
			this.splitContainerSelectAll.Margin = new Padding(0);
			this.splitContainerSelectAll.Name = "SelectAllSplitContainer";
			this.splitContainerSelectAll.Panel1.Controls.Add(this.buttonSelectAll);
			this.splitContainerSelectAll.Panel2.Controls.Add(this.progressBarSelectAllProgress);
			this.splitContainerSelectAll.Panel2Collapsed = true;
			this.splitContainerSelectAll.Size = new Size(728, 66);
			this.splitContainerSelectAll.SplitterDistance = 129;
			this.splitContainerSelectAll.SplitterWidth = 6;
			this.splitContainerSelectAll.TabIndex = 2;
			this.buttonSelectAll.Dock = DockStyle.Fill;
			this.buttonSelectAll.Location = new Point(0, 0);
			this.buttonSelectAll.Margin = new Padding(4);
			this.buttonSelectAll.Name = "buttonSelectAll";
			this.buttonSelectAll.Size = new Size(728, 66);
			this.buttonSelectAll.TabIndex = 0;
			this.buttonSelectAll.Text = "select all";
			this.buttonSelectAll.UseVisualStyleBackColor = true;
			this.buttonSelectAll.Click += this.buttonSelectAll_Click;
			this.progressBarSelectAllProgress.Dock = DockStyle.Fill;
			this.progressBarSelectAllProgress.Location = new Point(0, 0);
			this.progressBarSelectAllProgress.Margin = new Padding(4);
			this.progressBarSelectAllProgress.Name = "selectAllProgressBar";
			this.progressBarSelectAllProgress.Size = new Size(144, 150);
			this.progressBarSelectAllProgress.TabIndex = 0;
			this.superGridControl.Dock = DockStyle.Fill;
			this.superGridControl.FilterExprColors.SysFunction = Color.DarkRed;
			this.superGridControl.LicenseKey = "YOUR-SUPERGRID-LICENSE-KEY";
			this.superGridControl.Location = new Point(4, 70);
			this.superGridControl.Margin = new Padding(4);
			this.superGridControl.Name = "PreviewSeriesDataSuperGrid";
			this.superGridControl.PrimaryGrid.AllowEdit = false;
			this.superGridControl.PrimaryGrid.Columns.Add(this.IndexSuperC);
			this.superGridControl.PrimaryGrid.Columns.Add(this.ChannelDisplayNameSuperC);
			this.superGridControl.PrimaryGrid.Columns.Add(this.ChannelNameSuperC);
			this.superGridControl.PrimaryGrid.Columns.Add(this.MinimumSuperC);
			this.superGridControl.PrimaryGrid.Columns.Add(this.MinimumValueSuperC);
			this.superGridControl.PrimaryGrid.Columns.Add(this.MaximumValueSuperC);
			this.superGridControl.PrimaryGrid.Columns.Add(this.MaximumSuperC);
			this.superGridControl.PrimaryGrid.Columns.Add(this.UnitSuperC);
			this.superGridControl.PrimaryGrid.Columns.Add(this.SamplingRateSuperC);
			this.superGridControl.PrimaryGrid.Columns.Add(this.DeviceNameSuperC);
			this.superGridControl.PrimaryGrid.Columns.Add(this.IDSymbolSuperC);
			this.superGridControl.PrimaryGrid.Columns.Add(this.SampleCountSuperC);
			this.superGridControl.PrimaryGrid.EnableColumnFiltering = true;
			this.superGridControl.PrimaryGrid.EnableFiltering = true;
			this.superGridControl.PrimaryGrid.EnableRowFiltering = true;
			this.superGridControl.PrimaryGrid.Filter.Visible = true;
			this.superGridControl.PrimaryGrid.GroupByRow.Visible = true;
			this.superGridControl.PrimaryGrid.SelectionGranularity = SelectionGranularity.Row;
			this.superGridControl.Size = new Size(720, 577);
			this.superGridControl.TabIndex = 3;
			this.IndexSuperC.AllowEdit = false;
			this.IndexSuperC.AutoSizeMode = ColumnAutoSizeMode.None;
			this.IndexSuperC.EditorType = typeof(GridLabelXEditControl);
			this.IndexSuperC.Name = "IndexSuperC";
			this.IndexSuperC.Visible = false;
			this.ChannelDisplayNameSuperC.AllowEdit = false;
			this.ChannelDisplayNameSuperC.AutoSizeMode = ColumnAutoSizeMode.Fill;
			this.ChannelDisplayNameSuperC.EditorType = typeof(GridLabelXEditControl);
			this.ChannelDisplayNameSuperC.HeaderText = "ChannelDisplayNameSuperC";
			this.ChannelDisplayNameSuperC.Name = "ChannelDisplayNameSuperC";
			this.ChannelNameSuperC.AllowEdit = false;
			this.ChannelNameSuperC.AutoSizeMode = ColumnAutoSizeMode.Fill;
			this.ChannelNameSuperC.EditorType = typeof(GridLabelXEditControl);
			this.ChannelNameSuperC.HeaderText = "ChannelNameSuperC";
			this.ChannelNameSuperC.Name = "ChannelNameSuperC";
			this.MinimumSuperC.AllowEdit = false;
			this.MinimumSuperC.AutoSizeMode = ColumnAutoSizeMode.Fill;
			this.MinimumSuperC.EditorType = typeof(GridLabelXEditControl);
			this.MinimumSuperC.HeaderText = "MinimumSuperC";
			this.MinimumSuperC.Name = "MinimumSuperC";
			this.MinimumValueSuperC.AllowEdit = false;
			this.MinimumValueSuperC.AutoSizeMode = ColumnAutoSizeMode.Fill;
			this.MinimumValueSuperC.EditorType = typeof(GridLabelXEditControl);
			this.MinimumValueSuperC.HeaderText = "MinimumValueSuperC";
			this.MinimumValueSuperC.Name = "MinimumValueSuperC";
			this.MaximumValueSuperC.AllowEdit = false;
			this.MaximumValueSuperC.AutoSizeMode = ColumnAutoSizeMode.Fill;
			this.MaximumValueSuperC.EditorType = typeof(GridLabelXEditControl);
			this.MaximumValueSuperC.HeaderText = "MaximumValueSuperC";
			this.MaximumValueSuperC.Name = "MaximumValueSuperC";
			this.MaximumSuperC.AllowEdit = false;
			this.MaximumSuperC.AutoSizeMode = ColumnAutoSizeMode.Fill;
			this.MaximumSuperC.EditorType = typeof(GridLabelXEditControl);
			this.MaximumSuperC.HeaderText = "MaximumSuperC";
			this.MaximumSuperC.Name = "MaximumSuperC";
			this.UnitSuperC.AllowEdit = false;
			this.UnitSuperC.AutoSizeMode = ColumnAutoSizeMode.Fill;
			this.UnitSuperC.EditorType = typeof(GridLabelXEditControl);
			this.UnitSuperC.HeaderText = "UnitSuperC";
			this.UnitSuperC.Name = "UnitSuperC";
			this.SamplingRateSuperC.AllowEdit = false;
			this.SamplingRateSuperC.AutoSizeMode = ColumnAutoSizeMode.Fill;
			this.SamplingRateSuperC.EditorType = typeof(GridLabelXEditControl);
			this.SamplingRateSuperC.HeaderText = "SamplingRateSuperC";
			this.SamplingRateSuperC.Name = "SamplingRateSuperC";
			this.DeviceNameSuperC.AllowEdit = false;
			this.DeviceNameSuperC.AutoSizeMode = ColumnAutoSizeMode.Fill;
			this.DeviceNameSuperC.EditorType = typeof(GridLabelXEditControl);
			this.DeviceNameSuperC.HeaderText = "DeviceNameSuperC";
			this.DeviceNameSuperC.Name = "DeviceNameSuperC";
			this.IDSymbolSuperC.AllowEdit = false;
			this.IDSymbolSuperC.AutoSizeMode = ColumnAutoSizeMode.Fill;
			this.IDSymbolSuperC.EditorType = typeof(GridLabelXEditControl);
			this.IDSymbolSuperC.HeaderText = "IDSymbolSuperC";
			this.IDSymbolSuperC.Name = "IDSymbolSuperC";
			this.SampleCountSuperC.AllowEdit = false;
			this.SampleCountSuperC.EditorType = typeof(GridLabelXEditControl);
			this.SampleCountSuperC.Name = "SampleCountSuperC";
			this.SampleCountSuperC.Visible = false;
			this.ChartLayout.ColumnCount = 1;
			this.ChartLayout.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f));
			this.ChartLayout.Controls.Add(this.buttonSelectFullRange, 0, 0);
			this.ChartLayout.Dock = DockStyle.Fill;
			this.ChartLayout.Location = new Point(0, 0);
			this.ChartLayout.Margin = new Padding(4);
			this.ChartLayout.Name = "ChartLayout";
			this.ChartLayout.RowCount = 2;
			this.ChartLayout.RowStyles.Add(new RowStyle(SizeType.Absolute, 66f));
			this.ChartLayout.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
			this.ChartLayout.Size = new Size(434, 651);
			this.ChartLayout.TabIndex = 3;
			this.buttonSelectFullRange.Dock = DockStyle.Fill;
			this.buttonSelectFullRange.Location = new Point(0, 0);
			this.buttonSelectFullRange.Margin = new Padding(0);
			this.buttonSelectFullRange.Name = "buttonSelectFullRange";
			this.buttonSelectFullRange.Size = new Size(434, 66);
			this.buttonSelectFullRange.TabIndex = 0;
			this.buttonSelectFullRange.Text = "select full range";
			this.buttonSelectFullRange.UseVisualStyleBackColor = true;
			this.buttonSelectFullRange.Click += this.buttonSelectFullRange_Click;
			this.refreshTimer.Interval = 150;
			this.refreshTimer.Tick += this.refreshTimer_Tick;
			base.AutoScaleMode = AutoScaleMode.None;
			base.ClientSize = new Size(1176, 768);
			base.Controls.Add(this.MainLayout);
			base.Icon = (Icon)componentResourceManager.GetObject("$this.Icon");
			base.Margin = new Padding(4);
			base.MinimizeBox = false;
			base.Name = "TimeRangeSelector";
			base.StartPosition = FormStartPosition.CenterScreen;
			this.Text = "Select channels and time range";
			base.FormClosing += this.TimeRangeSelector_FormClosing;
			base.Paint += this.TimeRangeSelector_Paint;
			this.MainLayout.ResumeLayout(false);
			this.commandLayout.ResumeLayout(false);
			this.commandLayout.PerformLayout();
			this.splitContainer2.Panel1.ResumeLayout(false);
			this.splitContainer2.Panel2.ResumeLayout(false);
			((ISupportInitialize)this.splitContainer2).EndInit();
			this.splitContainer2.ResumeLayout(false);
			this.GridLayout.ResumeLayout(false);
			this.splitContainerSelectAll.Panel1.ResumeLayout(false);
			this.splitContainerSelectAll.Panel2.ResumeLayout(false);
			((ISupportInitialize)this.splitContainerSelectAll).EndInit();
			this.splitContainerSelectAll.ResumeLayout(false);
			this.ChartLayout.ResumeLayout(false);
			base.ResumeLayout(false);
		}

		/// <summary>
		/// Default point limit of 100 000 000; the constructor always overwrites it.
		/// </summary>
		private uint _pointCountLimit = 100000000U;
		private Charting.LightningChart PreviewChart;
		/// <summary>
		/// Records whether superGridControl_SelectionChanged is currently subscribed.
		/// </summary>
		private bool _selectionHandlerAttached;
		private PartClass _partClass;
		private int _partIndex;
		/// <summary>
		/// Starts at extreme sentinel values and is replaced by the full range once the grid has
		/// rows.
		/// </summary>
		private double _selectedRangeMin = double.MaxValue;
		private double _selectedRangeMax = double.MinValue;
		/// <summary>
		/// Starts at inverted extremes so that the first channel's first and last times always
		/// replace them during the grid fill.
		/// </summary>
		private double _fullRangeMin = double.MaxValue;
		private double _fullRangeMax = double.MinValue;
		private List<int> _selectedChannelIndexes = new List<int>();
		private double _dialogSelectedRangeMin;
		private double _dialogSelectedRangeMax;
		private bool _fullSelection;
		/// <summary>
		/// Set by the first Paint and required before the timer acts.
		/// </summary>
		private bool _painted;
		/// <summary>
		/// Ensures the automatic select-all in the timer runs only once.
		/// </summary>
		private bool _initialSelectionDone;
		private IContainer components;
		private TableLayoutPanel MainLayout;
		private TableLayoutPanel commandLayout;
		private Button okButton;
		private Button cancelButton;
		private SplitContainer splitContainer2;
		private TableLayoutPanel GridLayout;
		private Button buttonSelectAll;
		private TableLayoutPanel ChartLayout;
		private Button buttonSelectFullRange;
		private Label outlook;
		private System.Windows.Forms.Timer refreshTimer;
		private SplitContainer splitContainerSelectAll;
		private ProgressBar progressBarSelectAllProgress;
		private SuperGridControl superGridControl;
		private GridColumn IndexSuperC;
		private GridColumn ChannelDisplayNameSuperC;
		private GridColumn ChannelNameSuperC;
		private GridColumn MinimumSuperC;
		private GridColumn MinimumValueSuperC;
		private GridColumn MaximumValueSuperC;
		private GridColumn MaximumSuperC;
		private GridColumn UnitSuperC;
		private GridColumn SamplingRateSuperC;
		private GridColumn DeviceNameSuperC;
		private GridColumn IDSymbolSuperC;
		private GridColumn SampleCountSuperC;
	}
}
