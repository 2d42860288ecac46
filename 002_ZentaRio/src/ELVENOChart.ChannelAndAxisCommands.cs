/*
 * Partial ELVENOChart code that ties the channel grid (seriesDataGrid) to the LightningChart view.
 * Grid commands toggle channel visibility or move channels between segments, write each change
 * both to the grid cells and to SeriesData, and then rebuild series, segments and the cursor
 * readout. Other members export the chart as an image, build and tune Y axes, cache X limits per
 * SIDE in DataMinimums/DataMaximums, place cursors, evaluate formula channels by filling their
 * {GUID} placeholders sample by sample, save and restore the grid sort, and remove stored layouts.
 * Every cursor readout refresh here goes through BeginChartUpdate, UpdateCursorDisplay and
 * EndChartUpdate in that order. A timer handler starts or stops the current-values worker based on
 * the time elapsed since lastUpdateTick.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using Microsoft.VisualBasic;
using GallaNor;
using LandaVik;
using IxneLor;
using ElneTix;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.SuperGrid;
using DevComponents.DotNetBar.Controls;

using static ElneTix.CommonEnums;
using LightningChartLib.WinForms.Charting;
using LightningChartLib.WinForms.Charting.Annotations;
using LightningChartLib.WinForms.Charting.Axes;
using ChartLayout;

namespace ZentaRio
{
    public partial class ELVENOChart : UserControl
    {
        /// <summary>
        /// Toggles the visible flag of every selected grid row that is itself visible, then
        /// rebuilds chart visibility and segments. Grid events stay locked for the whole method so
        /// that the cell writes below don't run the grid's own change handlers halfway through.
        /// </summary>
        public void ChangeVisibilityOfSelectedChannels()
        {
            // Locked first and unlocked as the very last step, after the quick-grid sync, so that
            // every grid change made here is done with handlers silenced.
            LockSeriesDataGridEvents(true);
            ResetActiveSegment();
            foreach (DataGridViewRow selectedRow in seriesDataGrid.SelectedRows)
            {
                // Rows already hidden by the compacted list are skipped, so only channels the user
                // can see are toggled.
                if (selectedRow.Visible == true)
                {
                    string guidC = Convert.ToString(selectedRow.Cells["GUIDC"].Value);
                    // The new state is the inverse of the cell, e.g. a cell holding true gives b =
                    // false, which is then written both to the cell and to SeriesData so the two
                    // stay in step.
                    bool b = !Convert.ToBoolean(selectedRow.Cells["VisibleC"].Value);

                    selectedRow.Cells["VisibleC"].Value = b;
                    SeriesData.SetSeriesVisible(guidC, b);

                    // When the list is compacted, a channel that has just been hidden also
                    // disappears from the grid and loses its selection.
                    if (bool.Parse(selectedRow.Cells["VisibleC"].Value.ToString()) == false && ListaCanaliCompattata == true)
                    {
                        selectedRow.Visible = false;
                        selectedRow.Selected = false;
                    }

                    OnDataRefreshed();
                }
                // Sits inside the foreach but outside the visibility check, so the chart and
                // segments are rebuilt once for each selected row, hidden rows included.
                RegenChartSeriesAndAxesVisibility_WithChartUpdate();
                SetSeriesSegment();
            }

            // After the loop, label widths and the cursor readout are recomputed once for the new
            // set of visible channels.
            RecalculateLabelWidths();
            BeginChartUpdate();
            UpdateCursorDisplay(-1);
            EndChartUpdate();
            SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
            LockSeriesDataGridEvents(false);
        }

        /// <summary>
        /// Moves every visible selected channel to the segment given in one-based form, the form
        /// the grid's SegmentC column shows.
        /// </summary>
        public void MoveSelectedChannelsToSegment(int OneBasedTargetSegment)
        {
            LockSeriesDataGridEvents(true);
            ResetActiveSegment();

            foreach (DataGridViewRow selectedRow in seriesDataGrid.SelectedRows)
            {
                if (selectedRow.Visible == true)
                {
                    // SeriesData uses zero-based segments while the grid cell shows one-based
                    // ones: a target of 3 writes "3" into the cell and passes 2 to SetSegment.
                    int TargetSegment = OneBasedTargetSegment - 1;

                    selectedRow.Cells["SegmentC"].Value = OneBasedTargetSegment.ToString();

                    string guidC = Convert.ToString(selectedRow.Cells["GUIDC"].Value);
                    SeriesData.SetSegment(guidC, TargetSegment);

                    // Runs the grid's own cell-edit path on the changed SegmentC cell, so the edit
                    // is processed as if it had been typed, while events are locked.
                    ApplyGridCellEdit(selectedRow.Cells["SegmentC"].RowIndex, selectedRow.Cells["SegmentC"].ColumnIndex);
                }
            }

            // Segments are laid out once after all rows have been moved; the chart is then
            // invalidated so it repaints with the new layout.
            SetSeriesSegment();
            mainChart.Invalidate();

            BeginChartUpdate();
            UpdateCursorDisplay(-1);
            EndChartUpdate();
            SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
            LockSeriesDataGridEvents(false);
        }

        /// <summary>
        /// One-time setup guarded by isSplitterInitialized: the layout is applied and the
        /// SplitterMoved handler is attached only on the first call, so repeated calls never add
        /// the handler twice.
        /// </summary>
        public void SetSplitter()
        {
            if (isSplitterInitialized == false)
            {
                Apply_CurrentFormLayout();
                SetPropertiesChartLayout(ChannelGridAndChartSplitAutoPosition);
                ChannelSplitter.SplitterMoved += new SplitterEventHandler(LeftSplitterMoved);
                isSplitterInitialized = true;
            }
        }

        /// <summary>
        /// Shows a save dialog for the chart image, with the last used picture format listed first,
        /// and saves the chart to the chosen file.
        /// </summary>
        public void ExportImage()
        {
            SaveFileDialog dlg = new SaveFileDialog();
            string strExport = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("PictureExtension", "PNG").settingValue;
            String[] Extensions = null;
            // Array.Resize on a null reference creates a new six-slot array.
            Array.Resize(ref Extensions, 6);

            // Each case puts the stored format in slot 0 and the others after it; e.g. "JPG" gives
            // JPG, PNG, BMP, TIF, EMF, SVG. An unknown value falls back to the PNG order.
            switch (strExport)
            {
                case "PNG":
                    Extensions[0] = "PNG";
                    Extensions[1] = "BMP";
                    Extensions[2] = "JPG";
                    Extensions[3] = "TIF";
                    Extensions[4] = "EMF";
                    Extensions[5] = "SVG";
                    break;

                case "BMP":
                    Extensions[1] = "PNG";
                    Extensions[0] = "BMP";
                    Extensions[2] = "JPG";
                    Extensions[3] = "TIF";
                    Extensions[4] = "EMF";
                    Extensions[5] = "SVG";
                    break;

                case "JPG":
                    Extensions[1] = "PNG";
                    Extensions[2] = "BMP";
                    Extensions[0] = "JPG";
                    Extensions[3] = "TIF";
                    Extensions[4] = "EMF";
                    Extensions[5] = "SVG";
                    break;

                case "TIF":
                    Extensions[1] = "PNG";
                    Extensions[2] = "BMP";
                    Extensions[3] = "JPG";
                    Extensions[0] = "TIF";
                    Extensions[4] = "EMF";
                    Extensions[5] = "SVG";
                    break;

                case "EMF":
                    Extensions[1] = "PNG";
                    Extensions[2] = "BMP";
                    Extensions[3] = "JPG";
                    Extensions[4] = "TIF";
                    Extensions[0] = "EMF";
                    Extensions[5] = "SVG";
                    break;

                case "SVG":
                    Extensions[1] = "PNG";
                    Extensions[2] = "BMP";
                    Extensions[3] = "JPG";
                    Extensions[4] = "TIF";
                    Extensions[5] = "EMF";
                    Extensions[0] = "SVG";
                    break;

                default:
                    Extensions[0] = "PNG";
                    Extensions[1] = "BMP";
                    Extensions[2] = "JPG";
                    Extensions[3] = "TIF";
                    Extensions[4] = "EMF";
                    Extensions[5] = "SVG";
                    break;
            }

            string sFilt = "";
            // Builds the dialog filter as description|pattern pairs joined by "|"; the JPG entry,
            // for example, reads "JPG File JPG (*.JPG)|*.JPG". The first pair is the dialog's
            // default filter, so the stored format comes up preselected.
            for (int i = 0; i <= Extensions.Length - 1; i++)
            {
                if (i > 0)
                {
                    sFilt = sFilt + "|";
                }

                sFilt = sFilt + Extensions[i] + " File " + Extensions[i] + " (*." + Extensions[i] + ")|*." + Extensions[i];
            }

            dlg.Filter = sFilt;

            dlg.RestoreDirectory = true;
            dlg.Title = LanguageAndUIStaticClass.Determina_titolo_filedialog("EXPORT_IMAGE_TITLE", "");
            dlg.DefaultExt = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("PictureExtension", "PNG").settingValue;
            // The folder of the first chart file is preferred; only when it comes back empty is
            // the last saved picture folder used.
            string sDirectory = FileModule.GetPath(ChartName[0]);
            if (sDirectory == "")
            {
                sDirectory = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("PictureDirectory", "").settingValue;
            }

            dlg.InitialDirectory = sDirectory;
            if (dlg.ShowDialog(this) == DialogResult.OK)
            {
                string sFullFileName = dlg.FileName;
                // Remembers the chosen format for next time: a name such as "plot.jpg" stores
                // "JPG", which the switch above then puts first.
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("PictureExtension", new AppLevelECTSetting(Path.GetExtension(sFullFileName).ToUpper().Replace(".", "")));

                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("PictureDirectory", new AppLevelECTSetting(Path.GetDirectoryName(sFullFileName)));


                // The chart's own SaveToFile writes the image to the chosen file name.
                mainChart.SaveToFile(sFullFileName);
            }
        }

        /// <summary>
        /// Renders the chart into the caller's MemoryStream at the given pixel size; the stream
        /// reference itself is not replaced.
        /// </summary>
        public void SaveImageToStream(ref System.IO.MemoryStream stream, int Width, int Height)
        {
            mainChart.SaveToStream(stream, Width, Height);
        }

        private void HandleGridResize(System.Object sender, System.EventArgs e)
        {
            AutoResizeGridColumns();
        }

        /// <summary>
        /// Column auto-sizing is skipped while the grid is hidden.
        /// </summary>
        private void AutoResizeGridColumns()
        {
            if (seriesDataGrid.Visible == true)
            {
                seriesDataGrid.AutoResizeColumns();
            }
        }

        /// <summary>
        /// Creates a Y axis on the chart's XY view with the given range, segment, visibility and
        /// zoom settings, adds it to the view's YAxes and returns it. Title and units are set but
        /// kept hidden, and labels start with a fixed "0" format, which RisistemazioneAssiY later
        /// switches to automatic formatting.
        /// </summary>
        private AxisY CreateYAxis(LightningChart theChart, double ymin, double ymax, string sTitle, string sUnits, Color AxisColor, int segmentIndex, bool bVisible, bool bZoom)
        {
            AxisY tmpAxisY = new AxisY(theChart.ViewXY);
            tmpAxisY.SetRange(ymin, ymax);

            tmpAxisY.Units.Text = sUnits;
            tmpAxisY.Units.Visible = false;

            tmpAxisY.Title.Text = sTitle;
            tmpAxisY.Title.Angle = 90;
            // Title font size follows the screen-based multiplier; the tick labels below use the
            // same size divided by fontScale.
            tmpAxisY.Title.Font = new System.Drawing.Font("Microsoft Sans Serif", (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier), FontStyle.Regular);
            tmpAxisY.Title.DistanceToAxis = 0;
            tmpAxisY.Title.VerticalAlign = YAxisTitleAlignmentVertical.Center;
            tmpAxisY.Title.Visible = false;

            tmpAxisY.AutoFormatLabels = false;
            tmpAxisY.AutoDivSeparationPercent = 5;
            tmpAxisY.LabelsNumberFormat = "0";

            tmpAxisY.LabelsAngle = 90;

            tmpAxisY.LabelsFont = new Font(Font.FontFamily, (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier) / fontScale, FontStyle.Regular);
            // Axis line color is passed through AdaptColorToBackground, while title, label and
            // unit text all take AxisTitleColor().
            tmpAxisY.AxisColor = AdaptColorToBackground(AxisColor);

            tmpAxisY.Title.Color = AxisTitleColor();
            tmpAxisY.LabelsColor = AxisTitleColor();
            tmpAxisY.Units.Color = AxisTitleColor();

            ApplyYAxisGridColor(tmpAxisY);
            SetYAxisGridVisibility(tmpAxisY);
            // segmentIndex must name an existing segment of the view, since the axis is placed in
            // that segment.
            tmpAxisY.SegmentIndex = segmentIndex;

            tmpAxisY.Visible = false;
            tmpAxisY.Visible = bVisible;
            tmpAxisY.ZoomingEnabled = bZoom;

            theChart.ViewXY.YAxes.Add(tmpAxisY);

            return tmpAxisY;
        }

        /// <summary>
        /// Walks every Y axis except the placeholder axes whose title starts with
        /// "_#default@segment", hooks OnYAxisRangeChanged and turns automatic label formatting on.
        /// </summary>
        public void RisistemazioneAssiY()
        {
            foreach (AxisY axY in mainChart.ViewXY.YAxes)
            {
                if (axY.Title.Text.ToString().StartsWith("_#default@segment") == false)
                {
                    // Removing before adding keeps exactly one subscription even when this method
                    // runs more than once; removing a handler that is not attached does nothing.
                    axY.RangeChanged -= new AxisBase.RangeChangedEventHandler(OnYAxisRangeChanged);
                    axY.RangeChanged += new AxisBase.RangeChangedEventHandler(OnYAxisRangeChanged);
                    axY.AutoFormatLabels = true;
                }
            }
        }

        /// <summary>
        /// Stores the smallest and largest X value over all series in the slot of
        /// DataMinimums/DataMaximums for the given side, reading X values from mainChart.
        /// </summary>
        public void RicalcoloLimitiX(SIDE side)
        {
            // A HashSet drops repeated X values shared by several series; after sorting, the first
            // and last entries are the bounds. E.g. series with X {0,1,2} and {1,5} give 0 and 5.
            HashSet<double> set = new HashSet<double>();
            foreach (string sGUID in SeriesData.GetACopyOfPrivateDictionary().Keys)
            {
                double[] xvals = GetChartXValuesFromGUID(mainChart, sGUID);
                if (xvals.Length != 0)
                {
                    foreach (double val in xvals)
                    {
                        set.Add(val);
                    }
                }
            }
            double[] dArray = set.ToArray();
            Array.Sort(dArray);
            if (dArray.Length != 0)
            {
                DataMinimums[(int)side] = dArray[0];
                DataMaximums[(int)side] = dArray[dArray.Length - 1];
            }
            else
            {
                DataMinimums[(int)side] = 0;
                DataMaximums[(int)side] = 0;
            }
        }

        /// <summary>
        /// Returns the cached limits from the last RicalcoloLimitiX call for that side without
        /// recomputing them.
        /// </summary>
        public void GeSideCalculatedXLimits(SIDE side, ref double xmin, ref double xmax)
        {
            xmin = DataMinimums[(int)side];
            xmax = DataMaximums[(int)side];
        }

        /// <summary>
        /// Reads the current visible range of the first X axis, which may be zoomed and differ from
        /// the data limits.
        /// </summary>
        public void GetMainChartXAxisLimits(ref double xmin, ref double xmax)
        {
            xmin = mainChart.ViewXY.XAxes[0].Minimum;
            xmax = mainChart.ViewXY.XAxes[0].Maximum;
        }

        /// <summary>
        /// Only SIDE.MAIN is handled; it moves all four cursors to the same middle X value.
        /// </summary>
        public void RisistemazioneCursoriAlCentroDellAsseX(SIDE side)
        {
            if (side == SIDE.MAIN)
            {
                string sGUID = "";
                double[] xvals = null;
                // Takes the first series that has any X values; the rest are not looked at.
                foreach (string strGUID in SeriesData.GetACopyOfPrivateDictionary().Keys)
                {
                    xvals = GetChartXValuesFromGUID(mainChart, strGUID);
                    if (xvals.Length != 0)
                    {
                        sGUID = strGUID;
                        break;
                    }
                }

                double xmiddle = 0;
                if (sGUID != "")
                {
                    // Integer division picks the middle sample: 7 values give index 3, and 4
                    // values give index 2, the upper of the two middle ones.
                    int ixmiddle = xvals.Length / 2;
                    xmiddle = xvals[ixmiddle];
                }

                // When no series has X values, xmiddle stays 0 and all cursors go to X = 0.
                primaryCursor.ValueAtXAxis = xmiddle;
                secondaryCursor.ValueAtXAxis = xmiddle;
                OverviewCursorA.ValueAtXAxis = xmiddle;
                OverviewCursorB.ValueAtXAxis = xmiddle;
            }
        }

        /// <summary>
        /// Evaluates a formula channel whose text holds channel GUIDs in braces, such as "{A}*2".
        /// It checks every referenced channel, sizes xvalues from the first one, fills yvalues from
        /// that channel's time data, then evaluates the formula once per sample and stores the
        /// results in xvalues while widening minYvalori/maxYvalori. Returns false when a GUID is
        /// unknown, when there is no placeholder, or when anything throws.
        /// </summary>
        private bool TryEvaluateFormulaSeries(string sVirtualChannelConfiguration, ref double[] yvalues, ref double minX, ref double maxX, ref double[] xvalues, ref double minYvalori, ref double maxYvalori)
        {
            SeriesData.GetACopyOfPrivateDictionary();
            Evaluator evaluator = new Evaluator();
            string OriginalSourceChannel = "";

            try
            {
                int rigap = 0;
                int rigaf = 0;

                // cerco canale di riferimento
                while (sVirtualChannelConfiguration.IndexOf("{", rigap) >= 0 && sVirtualChannelConfiguration.IndexOf("}", rigap) > sVirtualChannelConfiguration.IndexOf("{", rigap))
                {
                    string strGUIDChannel = "";
                    StringModule.EstrapolaStringaFraDelimitatori(rigap + 1, sVirtualChannelConfiguration, "{", "}", ref strGUIDChannel, ref rigap, ref rigaf, StringComparison.Ordinal);

                    if (OriginalSourceChannel == "")
                    {
                        OriginalSourceChannel = strGUIDChannel;
                    }

                    if (SeriesData.KeyExists(strGUIDChannel) == false)
                    {
                        return false;
                    }

                    // Continues the search just past the closing brace, so each placeholder is
                    // visited once.
                    rigap = rigaf + 1;
                }

                if (OriginalSourceChannel == "")
                {
                    return false;
                }
                else
                {
                    // Output length comes from the first referenced channel, e.g. 1000 X values
                    // give 1000 result slots.
                    Array.Resize(ref xvalues, SeriesData.GetXValuesCount(OriginalSourceChannel));
                    MainPart.CanaleTempi[SeriesData.GetOriginalPartIndex(OriginalSourceChannel)].GetValues(ref yvalues);

                    // minX and maxX are taken from the first and last entries of the time data
                    // just loaded into yvalues.
                    minX = yvalues[0];
                    maxX = yvalues[yvalues.Length - 1];
                }

                List<double[]> Canali_sottostanti = new List<double[]>();
                string sFormula = sVirtualChannelConfiguration;
                rigap = 0;
                rigaf = 0;

                // Second pass: loads each placeholder's coordinate array in order of appearance,
                // so list entry i belongs to the i-th brace pair in the formula.
                while (sVirtualChannelConfiguration.IndexOf("{", rigap) >= 0 && sVirtualChannelConfiguration.IndexOf("}", rigap) > sVirtualChannelConfiguration.IndexOf("{", rigap))
                {
                    string strGUIDChannel = "";
                    StringModule.EstrapolaStringaFraDelimitatori(rigap + 1, sVirtualChannelConfiguration, "{", "}", ref strGUIDChannel, ref rigap, ref rigaf, StringComparison.Ordinal);
                    double[] coordValues = new double[0];
                    MainPart.CoordinatePuntiCanale[SeriesData.GetOriginalPartIndex(strGUIDChannel)].GetValues(ref coordValues);
                    Canali_sottostanti.Add(coordValues);
                    rigap = rigaf + 1;
                }

                // One evaluation per sample. Every coordinate array must have at least
                // yvalues.Length entries; a shorter one throws, and the outer catch then reports
                // it.
                for (int extidx = 0; extidx < yvalues.Length; extidx++)
                {
                    string sTemp = sFormula;

                    rigap = sFormula.IndexOf("{", 0);
                    rigaf = sFormula.IndexOf("}", 0);
                    int i = -1;

                    // Scans the original formula while substituting into the copy sTemp, so the
                    // counter i stays aligned with the list built above. Replace substitutes every
                    // occurrence of that placeholder at once.
                    while (rigap >= 0 && rigaf > rigap)
                    {
                        i++;
                        string strGUIDLocalChannel = sFormula.Substring(rigap + 1, rigaf - rigap - 1);
                        double candatum = Canali_sottostanti[i][extidx];
                        // The sample is written as text with up to 6 significant decimals and "."
                        // as separator; e.g. if sample 0 of A is 1.5, sTemp becomes the formula
                        // with 1.5 in place of {A}, and "{A}*2" evaluates to 3.
                        sTemp = sTemp.Replace("{" + strGUIDLocalChannel + "}", StringModule.NUM_to_STRINGA_decimali_significativi(candatum, 6, "."));
                        rigap = sFormula.IndexOf("{", rigaf + 1);
                        rigaf = sFormula.IndexOf("}", rigaf + 1);
                    }

                    List<string> variables = new List<string>();
                    object eresult = evaluator.Eval(sTemp, ref variables);

                    // A result is stored only when the evaluator reports no unresolved variable
                    // names; otherwise that slot keeps whatever it held.
                    if (variables.Count == 0)
                    {
                        try
                        {
                            // A result that cannot be turned into a double is ignored, leaving the
                            // slot unchanged, but the min/max check below still runs on it.
                            xvalues[extidx] = Convert.ToDouble(eresult);
                        }
                        catch
                        {
                        }

                        if (xvalues[extidx] < minYvalori)
                        {
                            minYvalori = xvalues[extidx];
                        }

                        if (xvalues[extidx] > maxYvalori)
                        {
                            maxYvalori = xvalues[extidx];
                        }
                    }
                }

                return true;
            }
            catch
            {
                // Any exception in the whole evaluation shows message 51 to the owner form and
                // returns false.
                string[] args = null;
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, MsgBoxStyle.OkOnly, 51, args);
                return false;
            }
        }

        /// <summary>
        /// Timer tick: refreshes the cursor readouts when the channel list is not compacted, and
        /// manages the current-values worker using the milliseconds passed since lastUpdateTick.
        /// </summary>
        private void HandleCurrentValuesTimer(object sender, System.EventArgs e)
        {
            // Cursor 0 is refreshed only while firstCursorClamped is set, and cursor 1 only when a
            // compared log is loaded; each refresh has its own Begin/EndChartUpdate pair.
            if (firstCursorClamped && !isChannelListCompacted)
            {
                BeginChartUpdate();
                UpdateCursorDisplay(0);
                EndChartUpdate();
            }

            if (isComparedLogLoaded && !isChannelListCompacted)
            {
                BeginChartUpdate();
                UpdateCursorDisplay(1);
                EndChartUpdate();
            }

            if (UpdateCurrentValuesWorkerStatus == (int)WORKERSTATUS.RUNNING) // working
            {
                // A running worker with no update for more than 500 ms is stopped with reason
                // "TIMEOUT", except while PlayTask is set.
                if (Environment.TickCount - lastUpdateTick > 500 && !PlayTask)
                {
                    StopUpdateCurrentValuesWorker("TIMEOUT");
                }
            }
            else if (UpdateCurrentValuesWorkerStatus == (int)WORKERSTATUS.STILL) // stopped
            {
                // A stopped worker is restarted with reason "POSCHANGED" once 250 ms have passed,
                // unless a refresh is already pending.
                if ((Environment.TickCount - lastUpdateTick) > 250)
                {
                    if (!isRefreshPending)
                    {
                        StartUpdateCurrentValuesWorker("POSCHANGED");
                    }
                }
            }
        }

        /// <summary>
        /// Applies one line width to both main cursors and both overview cursors; any exception is
        /// swallowed, so a failed assignment silently ends the update.
        /// </summary>
        public void RigeneraCursori(int spessore)
        {
            try
            {
                primaryCursor.LineStyle.Width = spessore;
                secondaryCursor.LineStyle.Width = spessore;
                OverviewCursorA.LineStyle.Width = spessore;
                OverviewCursorB.LineStyle.Width = spessore;
            }
            catch
            {
            }
        }

        private void HandleGridSortChanged(System.Object sender, System.EventArgs e)
        {
            SaveGridSortSettings();
        }

        /// <summary>
        /// Saves the sorted column name and the sort order as an int, which RestoreGridSortSettings
        /// reads back, then refreshes the cursor readout.
        /// </summary>
        private void SaveGridSortSettings()
        {
            string sortedCol = seriesDataGrid.SortedColumn.Name;
            int sortOrderInt = (int)seriesDataGrid.SortOrder;

            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("SeriesDataGrid_SortedColumnName", new AppLevelECTSetting(sortedCol));
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("SeriesDataGrid_SortOrder", new AppLevelECTSetting(sortOrderInt));
            BeginChartUpdate();
            UpdateCursorDisplay(-1);
            EndChartUpdate();
        }

        /// <summary>
        /// Reapplies the saved sort. Nothing happens when no column name was stored, and a failed
        /// settings read leaves the defaults "" and 0.
        /// </summary>
        private void RestoreGridSortSettings()
        {
            string sSortedColKey = "";
            int iSortTypeKey = 0;
            try
            {
                sSortedColKey = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("SeriesDataGrid_SortedColumnName", "").settingValue;
                int.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("SeriesDataGrid_SortOrder", 0).settingValue, out iSortTypeKey);
            }
            catch
            { }

            if (sSortedColKey != "")
            {
                // Stored values follow SortOrder: 1 is Ascending and 2 is Descending; any other
                // value, 0 included, falls back to ascending.
                ListSortDirection lsd = ListSortDirection.Ascending;
                if (iSortTypeKey == 1)
                {
                    lsd = ListSortDirection.Ascending;
                }
                else if (iSortTypeKey == 2)
                {
                    lsd = ListSortDirection.Descending;
                }
                // The column name must still exist in the grid, since the lookup by name is used
                // directly.
                seriesDataGrid.Sort(seriesDataGrid.Columns[sSortedColKey], lsd);
                // The header glyph is set to match the direction that was applied.
                seriesDataGrid.Columns[sSortedColKey].HeaderCell.SortGlyphDirection = ((int)lsd == (int)ListSortDirection.Ascending) ? System.Windows.Forms.SortOrder.Ascending : System.Windows.Forms.SortOrder.Descending;
            }
        }

        /// <summary>
        /// Turns a cell value into a double: null gives 0, a string is parsed by ValVirgoleDouble,
        /// and anything else is unboxed as double, so it must be a boxed double.
        /// </summary>
        private double ToDoubleValue(object oValue)
        {
            double concval = 0;

            if (oValue != null)
            {
                if (IsStringValue(oValue))
                {
                    bool IsConvertedOk = false;
                    // The success flag is not checked, so the parser's result is returned as is.
                    concval = StringModule.ValVirgoleDouble((string)oValue, ref IsConvertedOk);
                }
                else
                {
                    concval = (double)oValue;
                }
            }

            return concval;
        }

        private bool IsStringValue(object FoundValue)
        {
            return (FoundValue is string);
        }

        /// <summary>
        /// Sets the tooltip font from the screen multiplier, then either attaches localized
        /// tooltips to the chart, the navigator and the grid, or clears all three by passing null.
        /// </summary>
        public void SetToolTips(bool ChartToolTip)
        {
            helpTooltip.DefaultFont = new System.Drawing.Font("Microsoft Sans Serif", (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier), FontStyle.Regular);

            if (ChartToolTip)
            {
                helpTooltip.SetSuperTooltip(mainChart, new SuperTooltipInfo("", "", LanguageAndUIStaticClass.Tooltip_tr("Viewer3"), null, null, (eTooltipColor)16)); // Chart
                helpTooltip.SetSuperTooltip(this.overviewChart, new SuperTooltipInfo("", "", LanguageAndUIStaticClass.Tooltip_tr("Navigator3"), null, null, (eTooltipColor)16)); // Navigator
                helpTooltip.SetSuperTooltip(this.seriesDataGrid, new SuperTooltipInfo("", "", LanguageAndUIStaticClass.Tooltip_tr("Grid3"), null, null, (eTooltipColor)16)); // SeriesDataGrid
            }
            else
            {
                helpTooltip.SetSuperTooltip(mainChart, null); // Chart
                helpTooltip.SetSuperTooltip(this.overviewChart, null); // Navigator
                helpTooltip.SetSuperTooltip(this.seriesDataGrid, null); // SeriesDataGrid
            }
        }

        /// <summary>
        /// Stores the interpolation flag and redraws the cursor readout so the new setting shows at
        /// once.
        /// </summary>
        public void SetYValuesAreInterpolated(bool _YValuesAreInterpolated)
        {
            yValuesAreInterpolated = _YValuesAreInterpolated;
            BeginChartUpdate();
            UpdateCursorDisplay(-1);
            EndChartUpdate();
        }

        /// <summary>
        /// Stores the flag in isChannelGridBusy and redraws the cursor readout.
        /// </summary>
        public void SetCurrentValuesOnChartBackground(bool _CurrentValuesOnChartBackground)
        {
            isChannelGridBusy = _CurrentValuesOnChartBackground;
            BeginChartUpdate();
            UpdateCursorDisplay(-1);
            EndChartUpdate();
        }

        /// <summary>
        /// Stores the flag in isAnnotationDirty and redraws the cursor readout.
        /// </summary>
        public void SetCurrentValuesOnBalloon(bool _CurrentValuesOnBalloon)
        {
            isAnnotationDirty = _CurrentValuesOnBalloon;
            BeginChartUpdate();
            UpdateCursorDisplay(-1);
            EndChartUpdate();
        }

        /// <summary>
        /// Stores the auto-position flag and reapplies the chart layout with it right away.
        /// </summary>
        public void SetAutoSplitPosition(bool _AutoSplitPosition)
        {
            ChannelGridAndChartSplitAutoPosition = _AutoSplitPosition;
            SetPropertiesChartLayout(ChannelGridAndChartSplitAutoPosition);
        }

        private void HandleGridCellClick(System.Object sender, DataGridViewCellEventArgs e)
        {
            MoveCursorsToCellValue(e.RowIndex, e.ColumnIndex);
        }

        /// <summary>
        /// Acts on a click in the channel grid: name columns open the series editor, and the
        /// min/max columns move the active cursor to where that extreme occurs. Other columns do
        /// nothing.
        /// </summary>
        private void MoveCursorsToCellValue(int RowId, int ColId)
        {
            // only click on title or display name
            // not on row header
            if (RowId < 0)
            {
                return;
            }

            // Layouts are saved before the editor opens. Its accept/discard handlers are attached
            // only for the modal ShowDialog call and detached before Dispose, then the data is
            // refreshed.
            if (ColId == seriesDataGrid.Columns["ChannelNameC"].Index || ColId == seriesDataGrid.Columns["ChannelDisplayNameC"].Index)
            {
                string sGUID = Convert.ToString(seriesDataGrid.Rows[RowId].Cells["GUIDC"].Value);
                SaveAllLayoutIfChanged();
                SeriesManager seriesManager = new SeriesManager(MainPart, ComparedPart, SeriesData, LoadedFileCount, MainLogFilePartActiveChanellCount, MainLogFilePartChanellCount, ComparedLogFilePartActiveChanellCount, ComparedLogFilePartChanellCount, sGUID);
                seriesManager.AcceptedChangesEvent += new EventHandler(OnSeriesChangesAccepted);
                seriesManager.DiscardedChangesEvent += new EventHandler(OnSeriesChangesDiscarded);
                seriesManager.ShowDialog(this);
                seriesManager.AcceptedChangesEvent -= new EventHandler(OnSeriesChangesAccepted);
                seriesManager.DiscardedChangesEvent -= new EventHandler(OnSeriesChangesDiscarded);
                seriesManager.Dispose();
                OnDataRefreshed();
                return;
            }

            if (ColId == seriesDataGrid.Columns["MinimumBetweenCursorsC"].Index)
            {
                // set position of cursors of x-minium between them
                string sGUID = Convert.ToString(seriesDataGrid.Rows[RowId].Cells["GUIDC"].Value);

                // An index of -1 means SeriesData has no extreme between the cursors for this
                // channel, and nothing moves.
                int iMinimumBetweenCursorsindex = SeriesData.GetMinimumBetweenCursorsIndex(sGUID);
                if (iMinimumBetweenCursorsindex > -1)
                {
                    // areGridEventsHooked is true only while the cursor value is being set and is
                    // reset right after.
                    areGridEventsHooked = true;

                    // activeCursorIndex 0 moves primaryCursor and 1 moves secondaryCursor; any
                    // other value moves neither.
                    switch (activeCursorIndex)
                    {
                        case 0:
                            if (SeriesData.GetCurrentValues1(sGUID) != GetYValueFromGUID(mainChart, sGUID, iMinimumBetweenCursorsindex))
                            {
                                primaryCursor.ValueAtXAxis = GetChartXValuesFromGUID(mainChart, sGUID)[iMinimumBetweenCursorsindex];
                            }
                            break;

                        case 1:
                            if (SeriesData.GetCurrentValues2(sGUID) != GetXValueFromGUID(mainChart, sGUID, iMinimumBetweenCursorsindex))
                            {
                                secondaryCursor.ValueAtXAxis = GetChartXValuesFromGUID(mainChart, sGUID)[iMinimumBetweenCursorsindex];
                            }
                            break;
                    }

                    areGridEventsHooked = false;
                }
            }
            else if (ColId == seriesDataGrid.Columns["MaximumBetweenCursorsC"].Index)
            {
                // set position of cursors to x-maximum between them
                string sGUID = Convert.ToString(seriesDataGrid.Rows[RowId].Cells["GUIDC"].Value);

                int iMaximumBetweenCursorsindex = SeriesData.GetMaximumBetweenCursorsIndex(sGUID);
                if (iMaximumBetweenCursorsindex > -1)
                {
                    areGridEventsHooked = true;

                    switch (activeCursorIndex)
                    {
                        case 0:
                            if (SeriesData.GetCurrentValues1(sGUID) != GetXValueFromGUID(mainChart, sGUID, iMaximumBetweenCursorsindex))
                            {
                                primaryCursor.ValueAtXAxis = GetXValueFromGUID(mainChart, sGUID, iMaximumBetweenCursorsindex);
                            }
                            break;

                        case 1:
                            if (SeriesData.GetCurrentValues2(sGUID) != GetXValueFromGUID(mainChart, sGUID, iMaximumBetweenCursorsindex))
                            {
                                secondaryCursor.ValueAtXAxis = GetXValueFromGUID(mainChart, sGUID, iMaximumBetweenCursorsindex);
                            }
                            break;
                    }

                    areGridEventsHooked = false;
                }
            }
            else if (ColId == seriesDataGrid.Columns["MinimumValueC"].Index)
            {
                // set position of cursors of y-minimum
                string sGUID = Convert.ToString(seriesDataGrid.Rows[RowId].Cells["GUIDC"].Value);

                int iLinearIndex = -1;
                double[] yvalues = GetYValuesFromGUID(mainChart, sGUID);
                double maximumValue = SeriesData.GetMinimumValue(sGUID);
                // Linear search for the first sample within 0.000001 of the stored minimum, since
                // exact floating-point equality may miss it; e.g. a stored 2.0 matches a sample of
                // 2.0000004.
                for (int i = 0; i < yvalues.Length; i++)
                {
                    // per igualanza in virgola mobile ...
                    if (MathModule.UguaglianzaTollerante(yvalues[i], maximumValue, 0.000001))
                    {
                        iLinearIndex = i;
                        break;
                    }
                }

                if (iLinearIndex > -1)
                {
                    areGridEventsHooked = true;

                    switch (activeCursorIndex)
                    {
                        case 0:
                            if (SeriesData.GetCurrentValues1(sGUID) != GetXValueFromGUID(mainChart, sGUID, iLinearIndex))
                            {
                                primaryCursor.ValueAtXAxis = GetXValueFromGUID(mainChart, sGUID, iLinearIndex);
                            }
                            break;

                        case 1:
                            if (SeriesData.GetCurrentValues2(sGUID) != GetXValueFromGUID(mainChart, sGUID, iLinearIndex))
                            {
                                secondaryCursor.ValueAtXAxis = GetXValueFromGUID(mainChart, sGUID, iLinearIndex);
                            }
                            break;
                    }

                    areGridEventsHooked = false;
                }
            }
            else if (ColId == seriesDataGrid.Columns["MaximumValueC"].Index)
            {
                // set position of cursors of y-maximum
                string sGUID = Convert.ToString(seriesDataGrid.Rows[RowId].Cells["GUIDC"].Value);

                int iLinearIndex = -1;
                double[] yvalues = GetYValuesFromGUID(mainChart, sGUID);
                double maximumValue = SeriesData.GetMaximumValue(sGUID);
                // Same tolerant search for the stored maximum; with repeated maxima the earliest
                // sample wins.
                for (int i = 0; i < yvalues.Length; i++)
                {
                    // per igualanza in virgola mobile ...
                    if (MathModule.UguaglianzaTollerante(yvalues[i], maximumValue, 0.000001))
                    {
                        iLinearIndex = i;
                        break;
                    }
                }

                if (iLinearIndex > -1)
                {
                    areGridEventsHooked = true;

                    switch (activeCursorIndex)
                    {
                        case 0:
                            if (SeriesData.GetCurrentValues1(sGUID) != yvalues[iLinearIndex])
                            {
                                primaryCursor.ValueAtXAxis = GetXValueFromGUID(mainChart, sGUID, iLinearIndex);
                            }
                            break;

                        case 1:
                            if (SeriesData.GetCurrentValues2(sGUID) != yvalues[iLinearIndex])
                            {
                                secondaryCursor.ValueAtXAxis = GetXValueFromGUID(mainChart, sGUID, iLinearIndex);
                            }
                            break;
                    }

                    areGridEventsHooked = false;
                }
            }
        }

        /// <summary>
        /// Removes the selected layout from the combo box and the snapshot list. Item 0 can never
        /// be removed, and any exception is swallowed.
        /// </summary>
        private void RemoveSelectedLayout()
        {
            if (LayOutComboBox.SelectedItem == null) return;
            if (LayOutComboBox.SelectedIndex == 0) return;

            try
            {
                int SelectedIndex = LayOutComboBox.SelectedIndex;

                // The snapshot is merged back into its own file, not the channel properties file,
                // before the entry is dropped.
                MergeLayoutSnapshot(false, SelectedIndex);

                // If the removed layout is the active one, layout 0 is selected. If the active one
                // lies after it, its index moves down by one so it still names the same layout,
                // e.g. active 4 with 2 removed becomes 3.
                if (lastSelectedIndex == SelectedIndex)
                {
                    SelectLayout(0, true, false, true);
                }
                else if (lastSelectedIndex > SelectedIndex)
                {
                    lastSelectedIndex--;
                }

                // The combo box items and snapshots are parallel lists and must be removed
                // at the same index to stay aligned.
                this.LayOutComboBox.Items.RemoveAt(SelectedIndex);
                this.snapshots.RemoveAt(SelectedIndex);

                // Persists the shortened layout list after both lists have been updated.
                SaveLayoutList();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Merges the stored snapshot of a layout back into its file. A dynamic merge goes to the
        /// saved channel properties file instead, and does nothing when they are not applied. Index
        /// -1 or an empty slot does nothing.
        /// </summary>
        private void MergeLayoutSnapshot(bool _Dynamic, int index)
        {
            if (index != -1)
            {
                if (this.snapshots[index] != null)
                {
                    DataSnapshot snapshot = (DataSnapshot)this.snapshots[index];
                    string fileName = snapshot.FileName;

                    if (_Dynamic)
                    {
                        if (!applySavedChannelProperties)
                        {
                            return;
                        }

                        fileName = defaultChannelPropertiesPath;
                    }

                    // The slot index is passed on with the snapshot data and the target file name.
                    MergeLayoutFile(snapshot.DataCopy, fileName, index);
                }
            }
        }
    }
}
