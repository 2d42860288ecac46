/*
 * Applies a saved channel layout (a DataSet with a "Channel" table) to the main and overview
 * charts, saves layouts back, and links series titles, chart series and the channel grid so that
 * hovering or selecting one highlights the others. ApplyChannelLayout matches each loaded series
 * to a layout row, then pushes visibility, axis range, color, width, line type and segment into
 * both SeriesData and the two charts. A line-type change goes through ApplySeriesLineType, which
 * rebuilds the series and drops the channel entirely if rebuilding fails. The grid highlight is
 * shared state: channelSortIndex holds the one orange row and is cleared before a new one is set.
 * The file also restyles event cursors and annotation labels, runs the play mode that locks the
 * cursors, and stores the grid's column order in application settings.
 */
using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using ElneTix;
using LandaVik;
using LightningChartLib.WinForms.Charting;
using LightningChartLib.WinForms.Charting.Annotations;
using LightningChartLib.WinForms.Charting.Axes;
using LightningChartLib.WinForms.Charting.Titles;
using LightningChartLib.WinForms.Charting.Views.ViewXY;
using System.Collections.Generic;
using LightningChartLib.WinForms.Charting.SeriesXY;
using Microsoft.VisualBasic;

namespace ZentaRio
{
    public partial class ELVENOChart : UserControl
    {
        public void SaveAllLayoutIfChanged()
        {
            // -1 means no layout is selected, and then nothing is saved; a snapshot that cannot be
            // read gives an empty file name instead of stopping the save.
            if (lastSelectedIndex != -1)
            {
                string fileName;
                try
                {
                    fileName = ((ChartLayout.DataSnapshot)snapshots[lastSelectedIndex]).FileName;
                }
                catch
                {
                    fileName = "";
                }
                // The selected layout is captured first, so its current on-screen state is already
                // in its snapshot when the merge loop below writes every layout back.
                CaptureLayout(lastSelectedIndex, fileName);
            }
            // Every layout's snapshot is merged back into its file, the first one (layout 0) into
            // the saved channel properties.
            for (int i = 0; i < LayOutComboBox.Items.Count; i++)
            {
                MergeLayoutSnapshot(i == 0, i);
            }
        }

        /// <summary>
        /// Matches every series in SeriesData against the rows of the layout's "Channel" table,
        /// applies the first matching row's settings to the series and both charts, and hides
        /// unmatched series. It finishes by recomputing label widths and the chart layout.
        /// </summary>
        private void ApplyChannelLayout(DataSet layout)
        {
            ResetActiveSegment();
            // A layout counts as legacy when it has no "Version" table or its version is below
            // 1.0.0.0. Legacy layouts are matched on one normalized name, and current ones on
            // three exact names.
            bool isLegacyLayout = true;
            if (layout.Tables.Contains("Version"))
            {
                VersionModule.ECTVersion layoutVersion = new VersionModule.ECTVersion() { Major = 0, Minor = 0, Build = 0, Revision = 0 };
                try
                {
                    layoutVersion.Major = (int)layout.Tables["Version"].Rows[0]["Major"];
                    layoutVersion.Minor = (int)layout.Tables["Version"].Rows[0]["Minor"];
                    layoutVersion.Build = (int)layout.Tables["Version"].Rows[0]["Build"];
                    layoutVersion.Revision = (int)layout.Tables["Version"].Rows[0]["Revision"];
                }
                catch
                {
                }
                VersionModule.ECTVersion firstCurrentVersion = new VersionModule.ECTVersion() { Major = 1, Minor = 0, Build = 0, Revision = 0 };
                // VersionModule.VersioneMaggioreOUguale_Main compares the layout's version with
                // 1.0.0.0. Only when it returns true is the layout treated as current.
                if (VersionModule.VersioneMaggioreOUguale_Main(layoutVersion, firstCurrentVersion))
                {
                    isLegacyLayout = false;
                }
            }
            DataTable channels = layout.Tables["Channel"];
            // Each optional column is checked once up front, so layouts written without it still
            // load. A missing column leaves that property of the series as it already was.
            bool hasFormula = channels.Columns.Contains("Formula");
            bool hasName = channels.Columns.Contains("Name");
            bool hasDisplayName = channels.Columns.Contains("DisplayName");
            bool hasDeviceName = channels.Columns.Contains("DeviceName");
            bool hasAxisVisible = channels.Columns.Contains("AxisIsVisible");
            bool hasFormat = channels.Columns.Contains("Format");
            bool hasThickness = channels.Columns.Contains("Thickness");
            bool hasLineType = channels.Columns.Contains("LineType");
            bool hasSegmentIndex = channels.Columns.Contains("SegmentIndex");
            foreach (string guid in SeriesData.GetACopyOfPrivateDictionary().Keys)
            {
                string formula = SeriesData.GetFormula(guid).Trim();
                bool matched = false;
                if (formula == "")
                {
                    foreach (DataRow row in channels.Rows)
                    {
                        string displayName = "";
                        string name = "";
                        string deviceName = "";
                        string rowFormula = "";
                        if (hasFormula)
                        {
                            rowFormula = row["Formula"].ToString().Trim();
                        }
                        if (hasName)
                        {
                            name = row["Name"].ToString();
                        }
                        // When the layout has no DisplayName column, the Name column serves as the
                        // display name for matching.
                        if (hasDisplayName)
                        {
                            displayName = row["DisplayName"].ToString();
                        }
                        else if (hasName)
                        {
                            displayName = row["Name"].ToString();
                        }
                        if (hasDeviceName)
                        {
                            deviceName = row["DeviceName"].ToString();
                        }
                        // A row that carries a formula is never matched here, so formula rows in a
                        // layout have no effect on plain channels.
                        if (rowFormula == "")
                        {
                            if (isLegacyLayout)
                            {
                                // In a legacy layout, a series with no display name is matched on
                                // its normalized factory name against the row's Name. Otherwise
                                // its normalized display name is compared with the row's display
                                // name.
                                if (SeriesData.GetChannelDisplayName(guid) == "")
                                {
                                    matched = ProjectLibrary.DesNormalizzaNomeC(SeriesData.GetChannelFactoryName(guid)) == name;
                                }
                                else
                                {
                                    matched = ProjectLibrary.DesNormalizzaNomeC(SeriesData.GetChannelDisplayName(guid)) == displayName;
                                }
                            }
                            else
                            {
                                // A current layout needs all three names to be equal exactly. For
                                // example, the same channel name on a different device does not
                                // match.
                                matched = true;
                                matched = matched && SeriesData.GetChannelDisplayName(guid) == displayName;
                                matched = matched && SeriesData.GetChannelFactoryName(guid) == name;
                                matched = matched && SeriesData.GetDeviceName(guid) == deviceName;
                            }
                        }
                        if (matched)
                        {
                            // A series is shown only if SeriesData marks it managed and the row is
                            // Enabled. The charts are touched only when the visibility actually
                            // changes.
                            bool visible = SeriesData.GetManaged(guid) & (bool)row["Enabled"];
                            SeriesData.SetSeriesVisible(guid, visible);
                            if (GetSeriesVisible(mainChart, guid) != visible)
                            {
                                SetSeriesVisible(mainChart, guid, visible);
                                SetSeriesVisible(overviewChart, guid, visible);
                            }
                            double minimum = (double)row["Minimum"];
                            double maximum = (double)row["Maximum"];
                            // The range is stored in SeriesData only when minimum and maximum
                            // differ by more than 1e-6, so a degenerate 0..0 row keeps the stored
                            // range. The axes below are still set to the row's values.
                            if (Math.Abs(minimum - maximum) > 1e-06)
                            {
                                SeriesData.SetMinimum(guid, minimum);
                                SeriesData.SetMaximum(guid, maximum);
                            }
                            int axisIndex = GetAssignYAxisIndex(mainChart, guid);
                            AxisY mainAxis = mainChart.ViewXY.YAxes[axisIndex];
                            AxisY overviewAxis = overviewChart.ViewXY.YAxes[axisIndex];
                            // OnYAxisRangeChanged is detached while the main axis is set from the
                            // file and reattached afterwards, so these assignments do not run the
                            // handler that reacts to user range changes.
                            mainAxis.RangeChanged -= OnYAxisRangeChanged;
                            if (mainAxis.Minimum != minimum)
                            {
                                mainAxis.Minimum = minimum;
                            }
                            if (mainAxis.Maximum != maximum)
                            {
                                mainAxis.Maximum = maximum;
                            }
                            if (overviewAxis.Minimum != minimum)
                            {
                                overviewAxis.Minimum = minimum;
                            }
                            if (overviewAxis.Maximum != maximum)
                            {
                                overviewAxis.Maximum = maximum;
                            }
                            mainAxis.RangeChanged += OnYAxisRangeChanged;
                            if (hasAxisVisible)
                            {
                                // The saved axis flag is stored as is, but the main axis is shown
                                // only when the series itself is visible.
                                bool axisVisible = (bool)row["AxisIsVisible"];
                                SeriesData.SetAxisVisible(guid, axisVisible);
                                axisVisible &= visible;
                                if (mainAxis.Visible != axisVisible)
                                {
                                    mainAxis.Visible = axisVisible;
                                }
                            }
                            // Colors are stored as OLE integers. With the WhiteBackground setting
                            // on (it counts as on when it is missing), white lines become black so
                            // they stay visible.
                            int oleColor = (int)row["Color"];
                            if (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("WhiteBackground", bool.TrueString).settingValue == bool.TrueString && oleColor == ColorTranslator.ToOle(Color.White))
                            {
                                oleColor = ColorTranslator.ToOle(Color.Black);
                            }
                            Color color = ColorTranslator.FromOle(oleColor);
                            // Series on the COMPARED side are darkened by 50 percent so they can
                            // be told apart from the main side.
                            if (SeriesData.GetSide(guid) == CommonEnums.SIDE.COMPARED)
                            {
                                color = ControlPaint.Dark(color, 50f);
                            }
                            // SeriesData keeps the layout color, while the drawn line gets the
                            // color adapted to the current background.
                            SeriesData.SetColor(guid, color);
                            SetLineColor(guid, AdaptColorToBackground(color));
                            if (hasFormat)
                            {
                                string format = (string)row["Format"];
                                SeriesData.SetFormat(guid, format);
                            }
                            if (hasThickness)
                            {
                                int thickness = (int)row["Thickness"];
                                SeriesData.SetThickness(guid, thickness);
                                SetLineWidth(guid, thickness);
                            }
                            if (hasLineType)
                            {
                                // Passing the previous line type lets ApplySeriesLineType skip the
                                // rebuild when the type has not changed.
                                int previousLineType = SeriesData.GetLineType(guid);
                                int lineType = (int)row["LineType"];
                                ApplySeriesLineType(guid, previousLineType, lineType);
                            }
                            // Without a SegmentIndex column the search ends here. Either way only
                            // the first matching row is applied, and later duplicate rows are
                            // ignored.
                            if (!hasSegmentIndex)
                            {
                                break;
                            }
                            int segmentIndex = (int)row["SegmentIndex"];
                            // A negative segment index is clamped to 0.
                            if (segmentIndex < 0)
                            {
                                segmentIndex = 0;
                            }
                            SeriesData.SetSegment(guid, segmentIndex);
                            break;
                        }
                    }
                }
                // Any series not matched by a row, including every formula series since those skip
                // the row search, is hidden with its axis, so a layout shows only what it lists. The
                // default list (slot 0: the saved channel properties, empty until the chart first
                // saves them) only restores the channels it holds and leaves the others as loaded.
                if (!matched && lastSelectedIndex != 0)
                {
                    // An unmatched series is hidden in both charts and in SeriesData only if it is
                    // currently shown, and its axis is hidden the same way.
                    if (GetSeriesVisible(mainChart, guid))
                    {
                        SetSeriesVisible(mainChart, guid, false);
                        SetSeriesVisible(overviewChart, guid, false);
                        SeriesData.SetSeriesVisible(guid, false);
                    }
                    int axisIndex = GetAssignYAxisIndex(mainChart, guid);
                    if (mainChart.ViewXY.YAxes[axisIndex].Visible)
                    {
                        mainChart.ViewXY.YAxes[axisIndex].Visible = false;
                        SeriesData.SetAxisVisible(guid, false);
                    }
                }
            }
            // Label widths and the chart layout are recomputed once, after all series are updated,
            // because visibility and axis changes alter the space they need.
            RecalculateLabelWidths();
            SetPropertiesChartLayout(ChannelGridAndChartSplitAutoPosition);
        }

        private void OnSeriesTitleMouseMove(object sender, MouseEventArgs e)
        {
        }

        /// <summary>
        /// The title's Tag holds the series GUID. An empty tag highlights only the title, and
        /// otherwise the series and its grid row are highlighted as well, when the grid has a row
        /// for it.
        /// </summary>
        private void OnSeriesTitleMouseEnter(object sender, MouseEventArgs e)
        {
            SeriesTitle title = (SeriesTitle)sender;
            HighlightSeriesTitle(title);
            string guid = (string)title.Tag;
            if (guid != "")
            {
                HighlightSeries(mainChart, guid);
                int rowIndex = GetDataGridRowIndexFromGUID(guid);
                if (rowIndex >= 0)
                {
                    HighlightGridRow(rowIndex);
                }
            }
            mainChart.Invalidate();
        }

        /// <summary>
        /// Only one grid row is orange at a time: the row recorded in channelSortIndex is cleared
        /// first, then the new row is colored, recorded and revealed.
        /// </summary>
        private void HighlightGridRow(int rowIndex)
        {
            if (channelSortIndex >= 0)
            {
                ClearGridRowHighlight(channelSortIndex);
            }
            seriesDataGrid.Rows[rowIndex].DefaultCellStyle.BackColor = Color.Orange;
            channelSortIndex = rowIndex;
            RevealGridRow(rowIndex);
        }

        /// <summary>
        /// Restores the row's default back color and resets channelSortIndex to -1. A row index
        /// past the end of the grid (for example after rows were removed) is skipped, and the
        /// recorded index is left as it was.
        /// </summary>
        private void ClearGridRowHighlight(int rowIndex)
        {
            if (rowIndex < seriesDataGrid.Rows.Count)
            {
                seriesDataGrid.Rows[rowIndex].DefaultCellStyle.BackColor = default(Color);
                channelSortIndex = -1;
            }
        }

        /// <summary>
        /// Undoes OnSeriesTitleMouseEnter: the title returns to regular white, and the series and
        /// its grid row are unhighlighted when the tag holds a GUID.
        /// </summary>
        private void OnSeriesTitleMouseLeave(object sender, MouseEventArgs e)
        {
            SeriesTitle title = (SeriesTitle)sender;
            ResetSeriesTitle(title);
            string guid = (string)title.Tag;
            if (guid != "")
            {
                UnhighlightSeries(mainChart, guid);
                int rowIndex = GetDataGridRowIndexFromGUID(guid);
                if (rowIndex >= 0)
                {
                    ClearGridRowHighlight(rowIndex);
                }
            }
            mainChart.Invalidate();
        }

        /// <summary>
        /// A new Font is built with the same family and size but bold, because a font's style
        /// cannot be changed in place. The title also turns gold.
        /// </summary>
        private void HighlightSeriesTitle(SeriesTitle title)
        {
            FontStyle style = FontStyle.Bold;
            title.Font = new Font(title.Font.FontFamily.Name, title.Font.Size, style);
            title.Color = Color.Gold;
        }

        /// <summary>
        /// Mirrors HighlightSeriesTitle, setting a regular font and a white title.
        /// </summary>
        private void ResetSeriesTitle(SeriesTitle title)
        {
            FontStyle style = FontStyle.Regular;
            title.Font = new Font(title.Font.FontFamily.Name, title.Font.Size, style);
            title.Color = Color.White;
        }

        private void OnGridCellSelected(object sender, DataGridViewCellEventArgs e)
        {
            SelectChannelRow(e.RowIndex);
        }

        /// <summary>
        /// A negative row index (such as the header row) is ignored. Otherwise the series GUID is
        /// read from the GUIDC cell, with a null value becoming an empty string, and the row, the
        /// series and its title are highlighted together.
        /// </summary>
        private void SelectChannelRow(int rowIndex)
        {
            if (rowIndex >= 0)
            {
                string guid = Convert.ToString(seriesDataGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                HighlightGridRow(rowIndex);
                HighlightSeries(mainChart, guid);
                HighlightSeriesTitle(GetSeriesTitle(guid));
            }
        }

        private void OnGridCellLeave(object sender, DataGridViewCellEventArgs e)
        {
            DeselectChannelRow(e.RowIndex);
        }

        /// <summary>
        /// The counterpart of SelectChannelRow: it clears the row's color and unhighlights the
        /// series and its title.
        /// </summary>
        private void DeselectChannelRow(int rowIndex)
        {
            if (rowIndex >= 0)
            {
                string guid = Convert.ToString(seriesDataGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                ClearGridRowHighlight(rowIndex);
                UnhighlightSeries(mainChart, guid);
                ResetSeriesTitle(GetSeriesTitle(guid));
            }
        }

        /// <summary>
        /// Negative indexes are ignored. Otherwise OnSideSelected handles bringing the row into
        /// view.
        /// </summary>
        private void RevealGridRow(int rowIndex)
        {
            if (rowIndex >= 0)
            {
                OnSideSelected(rowIndex);
            }
        }

        public void ClickDefaultChannelButton()
        {
            // Selects layout slot 0, the default channel list.
            SelectLayout(0, true, false, true);
        }

        /// <summary>
        /// Rewrites a formula so that each GUID between braces is shown by its channel name: the
        /// display name, or the factory name when that is empty. For example, with display name ""
        /// and factory name "Speed" for GUID g, "{g}*2" becomes "{Speed}*2". An empty formula
        /// returns "".
        /// </summary>
        private string ReplaceChannelNamesInFormula(string formula)
        {
            if (formula == "")
            {
                return "";
            }
            string result = formula;
            int start = 0;
            int end = 0;
            // The loop runs while a "{" is found from start with a "}" after it. The helper fills
            // guid and moves start and end, and the search resumes after end.
            while (formula.IndexOf("{", start) >= 0 && formula.IndexOf("}", start) > formula.IndexOf("{", start))
            {
                string guid = "";
                StringModule.EstrapolaStringaFraDelimitatori(start + 1, formula, "{", "}", ref guid, ref start, ref end, StringComparison.Ordinal);
                string channelName = SeriesData.GetChannelDisplayName(guid);
                if (channelName == "")
                {
                    channelName = SeriesData.GetChannelFactoryName(guid);
                }
                // Replace changes every occurrence, so a GUID used twice is renamed in one pass.
                result = result.Replace("{" + guid + "}", "{" + channelName + "}");
                start = end + 1;
            }
            return result;
        }

        private void OnLayoutChanged(object sender, EventArgs e)
        {
            SetPropertiesChartLayout(ChannelGridAndChartSplitAutoPosition);
        }

        /// <summary>
        /// Reapplies the event line style to the cursors of both charts and rebuilds each event
        /// annotation's text per loaded file. Each chart's changes are wrapped in its own Begin/End
        /// update pair.
        /// </summary>
        public void RegenEvents()
        {
            BeginChartUpdate();
            // The loop runs down to index 2, so the first two line cursors keep their own style
            // and only the later ones get the event style.
            for (int i = mainChart.ViewXY.LineSeriesCursors.Count - 1; i > 1; i--)
            {
                mainChart.ViewXY.LineSeriesCursors[i].LineStyle.Width = (double)eventLineWidth;
                mainChart.ViewXY.LineSeriesCursors[i].LineStyle.Pattern = cursorLinePattern;
                mainChart.ViewXY.LineSeriesCursors[i].LineStyle.Color = cursorLineColor;
            }
            for (int fileIndex = 0; fileIndex < LoadedFileCount; fileIndex++)
            {
                int eventNumber = 0;
                // Annotation 0 is skipped. The Tag of every other annotation must be an int file
                // index, and events are numbered per file in collection order.
                for (int i = 1; i < mainChart.ViewXY.Annotations.Count; i++)
                {
                    AnnotationXY annotation = mainChart.ViewXY.Annotations[i];
                    if ((int)annotation.Tag == fileIndex)
                    {
                        eventNumber++;
                        // A label is visible only when at least one of the index or offset options
                        // is on.
                        annotation.Visible = EventOffsetOnAnnotation || EventIndexOnAnnotation;
                        double offset;
                        if (eventNumber > 1)
                        {
                            // The offset is the X distance from the preceding annotation in the
                            // collection. For example, with both options on, a third event at
                            // X=5.25 after one at X=3 reads " 3) 2.25". The first event of a file
                            // shows no offset.
                            offset = annotation.TargetAxisValues.X - mainChart.ViewXY.Annotations[i - 1].TargetAxisValues.X;
                        }
                        else
                        {
                            offset = 0d;
                        }
                        string text = "";
                        if (EventIndexOnAnnotation)
                        {
                            text = text + " " + eventNumber.ToString() + ")";
                        }
                        if (EventOffsetOnAnnotation && eventNumber > 1)
                        {
                            text = text + " " + offset.ToString("0.####");
                        }
                        annotation.Text = text;
                    }
                }
            }
            EndChartUpdate();
            BeginOverviewUpdate();
            for (int i = overviewChart.ViewXY.LineSeriesCursors.Count - 1; i > 1; i--)
            {
                overviewChart.ViewXY.LineSeriesCursors[i].LineStyle.Width = (double)eventLineWidth;
                overviewChart.ViewXY.LineSeriesCursors[i].LineStyle.Pattern = cursorLinePattern;
                overviewChart.ViewXY.LineSeriesCursors[i].LineStyle.Color = cursorLineColor;
            }
            EndOverviewUpdate();
        }

        /// <summary>
        /// Setting true records the start tick and the X of the active cursor (the primary one when
        /// activeCursorIndex is 0, otherwise the secondary), locks all four cursors against user
        /// dragging and starts the current-values worker. Setting false only unlocks them, and
        /// isPlaying is stored last in both cases.
        /// </summary>
        public bool PlayTask
        {
            get
            {
                return isPlaying;
            }
            set
            {
                if (value)
                {
                    // Environment.TickCount is the system uptime in milliseconds. PlayingStartTime
                    // and PlayingStartX expose this starting point to the code that advances
                    // playback.
                    playingStartTime = Environment.TickCount;
                    if (activeCursorIndex == 0)
                    {
                        playingStartX = primaryCursor.ValueAtXAxis;
                        primaryCursor.AllowUserInteraction = false;
                        secondaryCursor.AllowUserInteraction = false;
                        OverviewCursorA.AllowUserInteraction = false;
                        OverviewCursorB.AllowUserInteraction = false;
                    }
                    else
                    {
                        playingStartX = secondaryCursor.ValueAtXAxis;
                        primaryCursor.AllowUserInteraction = false;
                        secondaryCursor.AllowUserInteraction = false;
                        OverviewCursorA.AllowUserInteraction = false;
                        OverviewCursorB.AllowUserInteraction = false;
                    }
                    StartUpdateCurrentValuesWorker("PLAYTASK");
                }
                else
                {
                    primaryCursor.AllowUserInteraction = true;
                    secondaryCursor.AllowUserInteraction = true;
                    OverviewCursorA.AllowUserInteraction = true;
                    OverviewCursorB.AllowUserInteraction = true;
                }
                isPlaying = value;
            }
        }

        public long PlayingStartTime
        {
            get
            {
                return playingStartTime;
            }
        }

        public double PlayingStartX
        {
            get
            {
                return playingStartX;
            }
        }

        /// <summary>
        /// A parent resize always recomputes the layout with automatic positioning of the
        /// grid/chart split, while OnLayoutChanged uses the ChannelGridAndChartSplitAutoPosition
        /// setting.
        /// </summary>
        private void OnParentResized(object sender, EventArgs e)
        {
            SetPropertiesChartLayout(true);
        }

        /// <summary>
        /// After the user confirms a yes/no message whose default button is No, the file at
        /// defaultChannelPropertiesPath is deleted. Any deletion error is ignored.
        /// </summary>
        public void ClearChannelHistoy()
        {
            string[] messageArguments = null;
            if (LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, MsgBoxStyle.YesNo | MsgBoxStyle.DefaultButton2, 37, messageArguments) == MsgBoxResult.Yes)
            {
                try
                {
                    File.Delete(defaultChannelPropertiesPath);
                }
                catch
                {
                }
            }
        }

        public void SetApplySavedChannelProperties(bool _ApplySavedChannelProperties)
        {
            applySavedChannelProperties = _ApplySavedChannelProperties;
        }

        /// <summary>
        /// Stores each column's display index by column position as a comma list with a trailing
        /// comma. For example, three columns shown as third, first and second are saved as
        /// "2,0,1,".
        /// </summary>
        private void OnColumnDisplayIndexChanged(object sender, DataGridViewColumnEventArgs e)
        {
            DataGridViewColumnCollection columns = seriesDataGrid.Columns;
            string order = "";
            for (int i = 0; i < columns.Count; i++)
            {
                order = order + columns[i].DisplayIndex.ToString() + ",";
            }
            SaveColumnOrder(order);
        }

        private void SaveColumnOrder(string order)
        {
            Properties.Settings.Default.SeriesColumnOrder = order;
            Properties.Settings.Default.Save();
        }

        /// <summary>
        /// The saved order is applied by column position. Splitting "2,0,1," gives a trailing empty
        /// entry that lies past the last column, columns beyond the saved list keep their place,
        /// and a bad entry is logged while the remaining columns are still processed. An empty
        /// setting leaves the grid unchanged.
        /// </summary>
        public void RestoreColumnOrder(DataGridView dgv)
        {
            string order = Properties.Settings.Default.SeriesColumnOrder;
            if (order == "")
            {
                return;
            }
            // The handler is detached while indexes are assigned, so each intermediate order is
            // not saved over the one being restored.
            dgv.ColumnDisplayIndexChanged -= OnColumnDisplayIndexChanged;
            string[] indexes = order.Split(new char[] { ',' });
            DataGridViewColumnCollection columns = dgv.Columns;
            for (int i = 0; i < columns.Count; i++)
            {
                try
                {
                    if (indexes.Length > i)
                    {
                        columns[i].DisplayIndex = Convert.ToInt32(indexes[i]);
                    }
                }
                catch (Exception ex)
                {
                    GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message);
                }
            }
            dgv.ColumnDisplayIndexChanged += OnColumnDisplayIndexChanged;
        }

        /// <summary>
        /// Rebuilds a series with a new line type, and does nothing when the type is unchanged. The
        /// points come from re-evaluating the series formula or, for a plain channel, from MainPart
        /// or ComparedPart by its original part index. If creating the series, filtering its points
        /// or cloning it into the overview fails, the channel is removed from both charts, their
        /// axes, SeriesData and pointsByName.
        /// </summary>
        public void ApplySeriesLineType(string GUIDs, int ExLineType, int LineType)
        {
            if (ExLineType != LineType)
            {
                BeginChartUpdate();
                BeginOverviewUpdate();
                double[] times = new double[0];
                double[] values = new double[0];
                if (SeriesData.GetSide(GUIDs) == CommonEnums.SIDE.MAIN)
                {
                    string formula = SeriesData.GetFormula(GUIDs);
                    if (formula != "")
                    {
                        double minTime = double.MaxValue;
                        double maxTime = double.MinValue;
                        double minValue = double.MaxValue;
                        double maxValue = double.MinValue;
                        // Only the times and values are used. The ranges computed by the
                        // evaluation are discarded here.
                        TryEvaluateFormulaSeries(formula, ref times, ref minTime, ref maxTime, ref values, ref minValue, ref maxValue);
                    }
                    else
                    {
                        MainPart.CanaleTempi[SeriesData.GetOriginalPartIndex(GUIDs)].GetValues(ref times);
                        MainPart.CoordinatePuntiCanale[SeriesData.GetOriginalPartIndex(GUIDs)].GetValues(ref values);
                    }
                }
                else
                {
                    string formula = SeriesData.GetFormula(GUIDs);
                    if (formula != "")
                    {
                        double minTime = double.MaxValue;
                        double maxTime = double.MinValue;
                        double minValue = double.MaxValue;
                        double maxValue = double.MinValue;
                        TryEvaluateFormulaSeries(formula, ref times, ref minTime, ref maxTime, ref values, ref minValue, ref maxValue);
                    }
                    else
                    {
                        ComparedPart.CanaleTempi[SeriesData.GetOriginalPartIndex(GUIDs)].GetValues(ref times);
                        ComparedPart.CoordinatePuntiCanale[SeriesData.GetOriginalPartIndex(GUIDs)].GetValues(ref values);
                    }
                }
                // Axis indexes are read while the series is still attached to each chart, because
                // after removal they can no longer be looked up for it.
                int mainAxisIndex = GetAssignYAxisIndex(mainChart, GUIDs);
                RemoveSeriesFromChart(mainChart, GUIDs);
                int overviewAxisIndex = GetAssignYAxisIndex(overviewChart, GUIDs);
                RemoveSeriesFromChart(overviewChart, GUIDs);
                bool removed = false;
                try
                {
                    CreateSeries(GUIDs, mainChart.ViewXY.YAxes[mainAxisIndex], LineType);
                    // The new line type is stored only after the series has been created
                    // successfully.
                    SeriesData.SetLineType(GUIDs, LineType);
                }
                catch
                {
                    string[] messageArguments = null;
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, MsgBoxStyle.OkOnly, 51, messageArguments);
                    overviewChart.ViewXY.YAxes.Remove(overviewChart.ViewXY.YAxes[overviewAxisIndex]);
                    RemoveSeriesFromChart(mainChart, GUIDs);
                    mainChart.ViewXY.YAxes.Remove(mainChart.ViewXY.YAxes[mainAxisIndex]);
                    SeriesData.Remove(GUIDs);
                    if (pointsByName.ContainsKey(GUIDs))
                    {
                        pointsByName.Remove(GUIDs);
                    }
                    removed = true;
                }
                if (!removed)
                {
                    // The points are filtered around lastCursorX. A false result tears the channel
                    // down the same way a creation failure does.
                    if (!SetFilteredPoints(GUIDs, values, times, lastCursorX, SeriesData.GetSide(GUIDs)))
                    {
                        overviewChart.ViewXY.YAxes.Remove(overviewChart.ViewXY.YAxes[overviewAxisIndex]);
                        RemoveSeriesFromChart(mainChart, GUIDs);
                        mainChart.ViewXY.YAxes.Remove(mainChart.ViewXY.YAxes[mainAxisIndex]);
                        SeriesData.Remove(GUIDs);
                        if (pointsByName.ContainsKey(GUIDs))
                        {
                            pointsByName.Remove(GUIDs);
                        }
                        removed = true;
                    }
                    if (!removed)
                    {
                        // The new series gets back the stored name, color, thickness and
                        // visibility before it is cloned into the overview chart on the overview
                        // axis recorded earlier.
                        ApplySeriesStyle(GUIDs, SeriesData.GetChannelFactoryName(GUIDs), SeriesData.GetColor(GUIDs), SeriesData.GetThickness(GUIDs), SeriesData.GetSeriesVisible(GUIDs));
                        try
                        {
                            ClonedSeriesToZoomChartOnCurrentZoomXAxis(GUIDs, overviewChart.ViewXY.YAxes[overviewAxisIndex], SeriesData.GetSeriesVisible(GUIDs));
                        }
                        catch (Exception ex)
                        {
                            GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message);
                            string[] messageArguments = null;
                            LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, MsgBoxStyle.OkOnly, 51, messageArguments);
                            RemoveSeriesFromChart(overviewChart, GUIDs);
                            overviewChart.ViewXY.YAxes.Remove(overviewChart.ViewXY.YAxes[overviewAxisIndex]);
                            RemoveSeriesFromChart(mainChart, GUIDs);
                            mainChart.ViewXY.YAxes.Remove(mainChart.ViewXY.YAxes[mainAxisIndex]);
                            SeriesData.Remove(GUIDs);
                            if (pointsByName.ContainsKey(GUIDs))
                            {
                                pointsByName.Remove(GUIDs);
                            }
                        }
                    }
                }
                // The cursor display is refreshed before both update blocks close, so the readouts
                // reflect the rebuilt or removed series.
                UpdateCursorDisplay(-1);
                EndChartUpdate();
                EndOverviewUpdate();
            }
        }

        /// <summary>
        /// Returns the temporary series index kept in SeriesData and falls back to searching the
        /// chart's point-line series when that index is negative.
        /// </summary>
        private int GetSeriesIndex(LightningChart chart, string guid)
        {
            int index = SeriesData.GetTemporarySeriesIndex(guid);
            if (index < 0)
            {
                index = FindPointLineSeriesIndex(chart, guid);
            }
            return index;
        }
    }
}
