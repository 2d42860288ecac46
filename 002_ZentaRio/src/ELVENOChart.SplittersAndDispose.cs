/*
 * Handles the chart control's splitter, layout toolbar and grid events, and keeps the split
 * between the main chart and the overview at a stored percentage. OnFirstPaint runs a single time:
 * it sizes the split from mainOverviewRatio with the move and resize handlers detached, then sets
 * isGridReadOnly, which gates those handlers from then on. After that, resizing the control
 * re-applies the ratio, and a user drag is clamped to 50–90 percent and saved as a general
 * setting. Other handlers save splitter positions and expanded state, rebuild the single custom
 * X-axis tick, and gather the selected grid rows.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using ElneTix;
using LightningChartLib.WinForms.Charting;
using LightningChartLib.WinForms.Charting.Axes;
using GallaNor;
using DevComponents.DotNetBar;
using TorriRix;
using LandaVik;

namespace ZentaRio
{
    public partial class ELVENOChart : UserControl
    {
        /// <summary>
        /// The position is saved only while the splitter is docked left and expanded. Under any
        /// other dock style, the move just forces the splitter open again.
        /// </summary>
        private void LeftSplitterMoved(object sender, SplitterEventArgs e)
        {
            if (ChannelSplitter.Dock == DockStyle.Left)
            {
                if (ChannelSplitter.Expanded)
                {
                    SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("SplitContainerPropChart_VSplitterDistance", new LandaVik.AppLevelECTSetting(ChannelSplitter.SplitPosition.ToString()));
                }
                ChannelSplitter.Enabled = true;
            }
            else
            {
                ChannelSplitter.Expanded = true;
            }
        }

        private void EliminaModello_Click(object sender, EventArgs e)
        {
            RemoveSelectedLayout();
        }

        /// <summary>
        /// This property is set-only and takes effect at once, because the setter also calls
        /// SetBandsVisible with the new value.
        /// </summary>
        public bool ShowMarkerBands
        {
            set { showMarkerBands = value; SetBandsVisible(showMarkerBands); }
        }

        public string ChannelFileId
        {
            get { return channelFileId; }
        }

        public Color EventLineColor 
        { 
            get
            { 
                return cursorLineColor;
            }
            set
            {
                cursorLineColor = value;
            }
        }

        public LinePattern EventLinePattern
        {
            get
            { 
                return cursorLinePattern;
            }
            set
            {
                cursorLinePattern = value;
            }
        }

        private void Test_Click(object sender, EventArgs e)
        {

        }

        private void LayOutComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            // A null selection, as when the items are cleared, skips SelectLayout and leaves
            // EliminaModello's enabled state as it was.
            if (LayOutComboBox.SelectedItem == null)
            {
                return;
            }

            // EliminaModello is enabled only when the selected index is above 0.
            SelectLayout(LayOutComboBox.SelectedIndex, true, false, true);
            EliminaModello.Enabled = LayOutComboBox.SelectedIndex > 0;
        }

        private void layoutToolStrip_SizeChanged(object sender, EventArgs e)
        {
            // The space left of the combo box is the sum of the fixed buttons and separators plus
            // 10 px. Example: button and separator widths of 24+24+24+6+6 plus 10 give 94, so a
            // 300 px toolstrip gets a 206 px combo box.
            int gapBefore_CB_TreeViewMode = importTemplateButton.Width + EsportaInModello.Width + EliminaModello.Width + layoutSeparator1.Width + layoutSeparator2.Width + 10;
            if (layoutToolStrip.Width > gapBefore_CB_TreeViewMode)
            {
                LayOutComboBox.Size = new Size(layoutToolStrip.Width - gapBefore_CB_TreeViewMode, LayOutComboBox.Height);
            }
            else
            {
                // When the toolstrip is narrower than the fixed items, the combo box collapses to
                // zero width instead of taking a negative size.
                LayOutComboBox.Width = 0;
            }

            // PerformLayout and Refresh are called so the toolstrip repositions its items with the
            // new combo width right away.
            layoutToolStrip.PerformLayout();
            layoutToolStrip.Refresh();
        }

        private void expandableSplitterUpperLower_ExpandedChanged(object sender, ExpandedChangeEventArgs e)
        {
            // On expanding, the splitter gets a minimum size of 22 or 23 font-scaled units,
            // depending on the dock side, so it does not reopen almost closed.
            if (commonPropertiesSplitter.Expanded)
            {
                if (commonPropertiesSplitter.Dock == DockStyle.Bottom)
                {
                    if (commonPropertiesSplitter.SplitPosition < (int)(22 * FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier))) commonPropertiesSplitter.SplitPosition = (int)(22 * FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier));
                }
                else
                {
                    if (commonPropertiesSplitter.SplitPosition < (int)(23 * FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier))) commonPropertiesSplitter.SplitPosition = (int)(23 * FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier));
                }
            }
            // The expanded flag is saved on both expand and collapse, after any minimum size has
            // been applied.
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CommonPropertiesSplitterIsExpanded", new LandaVik.AppLevelECTSetting(commonPropertiesSplitter.Expanded));
        }

        /// <summary>
        /// Returns the union of visible selected rows and the rows of visible selected cells, so a
        /// row counts once even when both it and its cells are selected.
        /// </summary>
        private HashSet<int> GetSelectedVisibleRowIndices()
        {
            var selectedRows = new HashSet<int>();
            if (seriesDataGrid.Rows.Count == 0)
            {
                return selectedRows;
            }

            foreach (DataGridViewRow dataGridViewRow in seriesDataGrid.SelectedRows)
            {
                if (!dataGridViewRow.Visible)
                {
                    continue;
                }

                selectedRows.Add(dataGridViewRow.Index);
            }

            foreach (DataGridViewCell dataGridViewCell in seriesDataGrid.SelectedCells)
            {
                if (!seriesDataGrid.Rows[dataGridViewCell.RowIndex].Visible)
                {
                    continue;
                }

                selectedRows.Add(dataGridViewCell.RowIndex);
            }

            // With nothing visible selected, the first visible row is chosen and also marked
            // Selected in the grid as a side effect. If every row is hidden, the set stays empty.
            if (selectedRows.Count == 0)
            {
                for (int i = 0; i < seriesDataGrid.Rows.Count; i++)
                {
                    var dataGridViewRow = seriesDataGrid.Rows[i];
                    if (!dataGridViewRow.Visible)
                    {
                        continue;
                    }

                    selectedRows.Add(dataGridViewRow.Index);
                    seriesDataGrid.Rows[dataGridViewRow.Index].Selected = true;
                    break;
                }
            }

            return selectedRows;
        }

        private void HandleEmptySplitterMoved(object sender, SplitterEventArgs e)
        {
        }

        private void ShowDeviceInfoInEditor(object sender, EventArgs e)
        {
            // The owner form stays disabled while the editor runs, because the show call waits for
            // the editor to exit.
            OwnerForm.Enabled = false;
            CommonEnums.SIDE side;
            string textContent = "";

            // With one file loaded, only the main block is shown, with no heading. With two or
            // more, each block gets a translated heading and the blocks are separated by blank
            // lines. With none, the text stays empty.
            if (LoadedFileCount > 0)
            {
                if (LoadedFileCount > 1)
                {
                    textContent += LanguageAndUIStaticClass.Tr("MainFileDeviceInfo") + "\r\n\r\n";
                }
                side = CommonEnums.SIDE.MAIN;
                textContent += PartPRBlockTextContent[(int)side];
            }

            if (LoadedFileCount > 1)
            {
                textContent += "\r\n\r\n\r\n";
                textContent += LanguageAndUIStaticClass.Tr("ComparedFileDeviceInfo") + "\r\n\r\n";
                side = CommonEnums.SIDE.COMPARED;
                textContent += PartPRBlockTextContent[(int)side];
            }

            EvneZa.ShowTemporaryTextContentInDefaultApplicationOrECTRTFEditorAndWaitForExit(textContent);

            OwnerForm.Enabled = true;
        }

        /// <summary>
        /// Scans rows 0 to maxGlobalChIndex - 1 of part.Channels, so maxGlobalChIndex must not
        /// exceed the row count. Managed rows not named MARKER@ELVENO are appended to chanellsIdxOrd,
        /// in row order, after any indices it already holds.
        /// </summary>
        private void CollectManagedChannels(CommonEnums.SIDE side, PartClass part, int maxGlobalChIndex, ref List<int> chanellsIdxOrd)
        {
            // Only the MAIN side updates the Main counters. Every other side value uses the
            // Compared counters.
            if (side == CommonEnums.SIDE.MAIN)
            {
                MainLogFilePartActiveChanellCount = 0;
                for (int i = 0; i < maxGlobalChIndex; i++)
                {
                    // Both casts unbox the cell values, so a DBNull in Managed or Name throws
                    // InvalidCastException.
                    if ((bool)part.Channels.Rows[i]["Managed"] == true && ((string)part.Channels.Rows[i]["Name"]) != "MARKER@ELVENO")
                    {
                        // MainLogFilePartChanellCount is incremented, not reset, so it grows
                        // across calls. MainLogFilePartActiveChanellCount is set to zero above.
                        MainLogFilePartChanellCount++;
                        chanellsIdxOrd.Add(i);
                    }
                }
            }
            else
            {
                ComparedLogFilePartActiveChanellCount = 0;
                for (int i = 0; i < maxGlobalChIndex; i++)
                {
                    if ((bool)part.Channels.Rows[i]["Managed"] == true && ((string)part.Channels.Rows[i]["Name"]) != "MARKER@ELVENO")
                    {
                        ComparedLogFilePartChanellCount++;
                        chanellsIdxOrd.Add(i);
                    }
                }
            }
        }

        private void OnFirstPaint(object sender, PaintEventArgs e)
        {
            // isGridReadOnly is false only before the first paint, so this setup runs once.
            if (isGridReadOnly == false)
            {
                ProjectLibrary.screenBasedMultiplier = ScreenInfo.GetScreenBasedMultiplier(OwnerForm);
                // Rows auto-size to their displayed cells on scaled screens (multiplier above 1)
                // or when the recalculated font size is below 9.
                if (ProjectLibrary.screenBasedMultiplier > 1 || FontModule.RecalcCustomFontSize(ProjectLibrary.screenBasedMultiplier) < 9)
                {
                    seriesDataGrid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCells;
                }

                // Both handlers are detached while the ratio is applied. Otherwise setting
                // SplitterDistance would fire OnMainSplitterMoved, which would clamp and save the
                // ratio before setup finishes.
                EnableMainAndOverviewSplitEvent(false);
                EnableControlSizeChangedEvent(false);
                ApplySplitRatio();
                EnableControlSizeChangedEvent(true);
                EnableMainAndOverviewSplitEvent(true);
                // Setting the flag last lets OnControlSizeChanged and OnMainSplitterMoved start
                // acting only after the initial split is in place.
                isGridReadOnly = true;
            }
        }

        private void ApplySplitRatio()
        {
            try
            {
                Screen scr = Screen.FromControl(this);
                // mainOverviewRatio is a percentage of the container height. Example: a 400 px container
                // at 75 gives a SplitterDistance of 300. Any exception from an out-of-range
                // distance is swallowed, so a failed apply leaves the splitter where it was.
                chartSplitContainer.SplitterDistance = (int)(this.chartSplitContainer.Height * (mainOverviewRatio / 100f));
                chartSplitContainer.Refresh();
            }
            catch (Exception) { }
        }

        /// <summary>
        /// isUpdatingGrid records whether OnControlSizeChanged is attached, so repeated enable or
        /// disable calls attach or detach it at most once.
        /// </summary>
        public void EnableControlSizeChangedEvent(bool enabled)
        {
            if (enabled)
            {
                if (isUpdatingGrid == false)
                {
                    this.SizeChanged += OnControlSizeChanged;
                    isUpdatingGrid = true;
                }
                return;
            }
            if (isUpdatingGrid)
            {
                this.SizeChanged -= OnControlSizeChanged;
                isUpdatingGrid = false;
            }
        }

        /// <summary>
        /// areEventsEnabled plays the same role for OnMainSplitterMoved, which keeps the handler
        /// from being attached twice.
        /// </summary>
        public void EnableMainAndOverviewSplitEvent(bool enable)
        {
            if (enable)
            {
                if (areEventsEnabled == false)
                {
                    chartSplitContainer.SplitterMoved += OnMainSplitterMoved;
                    areEventsEnabled = true;
                }
                return;
            }
            if (areEventsEnabled)
            {
                chartSplitContainer.SplitterMoved -= OnMainSplitterMoved;
                areEventsEnabled = false;
            }
        }

        private void OnControlSizeChanged(object sender, EventArgs e)
        {
            if (isGridReadOnly == false)
                return;
            ApplySplitRatio();
        }

        private void OnMainSplitterMoved(object sender, SplitterEventArgs e)
        {
            if (isGridReadOnly == false)
                return;
            // The dragged position becomes a percentage clamped to 50–90. Example: a 400 px
            // container with a 380 px Panel1 gives 95, which is clamped to 90, so SplitterDistance
            // becomes 360. A 100 px Panel1 gives 25, raised to 50, which is 200 px.
            int c = (int)Math.Round(100d * (((float)chartSplitContainer.Panel1.Height / (float)chartSplitContainer.Height)));
            if (c < 50)
            {
                c = 50;
            }
            else
            {
                if (c > 90)
                {
                    c = 90;
                }
            }
            int h = (int)(this.chartSplitContainer.Height * (c / 100f));
            chartSplitContainer.SplitterDistance = h;
            // The ratio is recomputed from the pixel distance after truncation, and it is saved
            // only when it differs from the stored value.
            int newRatio = (int)Math.Round(100d * ((float)h / (float)chartSplitContainer.Height));
            if (newRatio != mainOverviewRatio)
            {
                mainOverviewRatio = newRatio;
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("MainAndOverview_Ratio", new LandaVik.AppLevelECTSetting(StringModule.NUM_to_STRINGA_decimali_significativi(mainOverviewRatio, 10, ".")));
            }
        }

        private void UpdateCustomAxisTicks(bool enabled, double seconds)
        {
            if (enabled)
            {
                // The tick change is wrapped in BeginUpdate/EndUpdate so the chart redraws once.
                mainChart.BeginUpdate();

                // Existing ticks are disposed and cleared first, so when enabled the axis holds
                // exactly one custom tick, at the given seconds.
                DisposeAllAndClear(((AxisBase)XAxis).CustomTicks);

                // The DateAxis setting is compared as the string form of true. When it is set, the
                // label is the axis value converted to a date and time. Otherwise it is the
                // seconds formatted to the time-tolerance digit count.
                if (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("DateAxis", false).settingValue == true.ToString())
                {
                    ((List<CustomAxisTick>)(((AxisBase)XAxis).CustomTicks)).Add(new CustomAxisTick(((AxisBase)XAxis), seconds, ((AxisBase)XAxis).AxisValueToDateTime(seconds).ToString("yyyy/MM/dd HH:mm:ss.FFFFFFF")));
                }
                else
                {
                    ((List<CustomAxisTick>)(((AxisBase)XAxis).CustomTicks)).Add(new CustomAxisTick(((AxisBase)XAxis), seconds, StringModule.NUM_to_STRINGA_decimali_significativi(seconds, TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".")));
                }
                ((AxisBase)XAxis).InvalidateCustomTicks();
                mainChart.EndUpdate();
            }
            else
            {
                mainChart.BeginUpdate();

                DisposeAllAndClear(((AxisBase)XAxis).CustomTicks);

                ((AxisBase)XAxis).InvalidateCustomTicks();
                mainChart.EndUpdate();
            }

        }

        /// <summary>
        /// A null list is ignored. Null entries are skipped by the conditional call, and the list
        /// is always emptied after the disposals.
        /// </summary>
        public static void DisposeAllAndClear<T>(List<T> list) where T : IDisposable
        {
            if (list == null)
            {
                return;
            }

            foreach (T entry in list)
            {
                entry?.Dispose();
            }

            list.Clear();
        }

        protected override void Dispose(bool disposing)
        {
            // Components are released only on an explicit dispose, not during finalization. The
            // base UserControl then disposes its child controls.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
