/*
 * Manages the layout and channel data of a partial chart control: it arranges the channel grid,
 * the chart and the common-properties panel from application settings, translates captions, and
 * checks or converts channel sampling rates. Apply_CurrentFormLayout reads the orientation setting
 * and calls either ApplyHorizontalLayout or ApplyVerticalLayout. Both layouts detach the splitter
 * ExpandedChanged handler, resize the splitters and reattach it, using the shared
 * SplitterHandlersAttached flag. SetPropertiesChartLayout fits the vertical splitter to the grid's
 * visible width. The sampling-rate methods query SeriesData, and ConvertToConstantSamplingRate
 * rewrites the managed, visible MAIN-side series and restores both charts' bands.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using LightningChartLib.WinForms.Charting;
using LightningChartLib.WinForms.Charting.SeriesXY;

namespace ZentaRio
{
    public partial class ELVENOChart
    {
        #region Helpers

		/// <summary>
		/// Moves the channel splitter so the grid shows all its visible columns, but only in
		/// vertical orientation (setting value 1), with the splitter expanded and autofit
		/// requested. A non-numeric orientation setting parses to 0, so nothing happens. Example:
		/// row headers 40 plus visible columns 100 and 150 give 290; a control 800 wide with a
		/// 6-pixel splitter caps it at 594, so 290 is used, while a 400-wide control caps it at
		/// 194.
		/// </summary>
		private void SetPropertiesChartLayout(bool dataGridAutofitEnabled)
		{
			if (OwnerForm == null) return;
			if(OwnerForm.WindowState != FormWindowState.Minimized)
			{
				Int32 tempInt;
				Int32.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("SplitContainerPropChart_CurrentOrientation", "1").settingValue, out tempInt);
				if(tempInt == 1)
				{
					if (ChannelSplitter.Expanded)
					{
						if (dataGridAutofitEnabled)
						{
							Int32 yaxis = seriesDataGrid.RowHeadersWidth;
							foreach (DataGridViewColumn col in seriesDataGrid.Columns)
							{
								if (col.Visible)
								{
									yaxis += col.Width;
								}
							}
							// The 200 pixels are kept free for the chart to the right of the
							// splitter.
							Int32 maxAvailablePosition = this.Width - ChannelSplitter.Width - 200; //200 is picked to plot the chart. Also, by doing so, when the form is maximized, the splitter is kept on the same position relative to the right border instead of to the left.
							if (yaxis > maxAvailablePosition)
							{
								yaxis = maxAvailablePosition;
							}
							if (yaxis < 0) //normally this is impossible
							{
								return;
							}
							// ResetActiveSegment runs only when the position really changes, and
							// always before the splitter moves.
							if (ChannelSplitter.SplitPosition != yaxis)
							{ 
								ResetActiveSegment();
								ChannelSplitter.SplitPosition = yaxis;
							}						
						}				
					}			
				}
				
			}			
		}

        /// <summary>
        /// this public method is used to restore the layout of the controls, according to the orientationtype.
        /// </summary>
        public void Apply_CurrentFormLayout()
        {
            // Only the setting value 0 selects the horizontal layout; any other number, or a value
            // that fails to parse and leaves 0, follows the switch below.
            if (OwnerForm.WindowState == FormWindowState.Minimized) return;

            int tempInt;
            Int32.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("SplitContainerPropChart_CurrentOrientation", "1").settingValue, out tempInt);

            // the following setting is used to determine the orientation type of the control layout.
            switch (tempInt)
            {// the values for the orientation type setting are: 0 for horizontal split, 1 for vertical split.
                case 0:
                    ApplyHorizontalLayout();
                    break;
                default:
                    ApplyVerticalLayout();
                    break;
            }
        }

        /// <summary>
        /// Docks the grid above the chart. The splitter height is derived from the grid's content
        /// height, clamped and saved back to the HSplitterDistance setting, then read again and
        /// applied.
        /// </summary>
        private void ApplyHorizontalLayout()
        {
            // used to calculate the bottom bar legend height, so that it covers all the available space extended to its minimum
            int MaxTotalHeight;
            int Value1;

            int ChartControlHeight = this.Height;

            //so the user knows that with a click he will change the presentation type from horizontal split to vertical split
            SplitOrientationButton.Image = ZentaRio.Properties.Resources.upright_18;

            //freeze the toolbar splitter
            if (SplitterHandlersAttached) commonPropertiesSplitter.ExpandedChanged -= new DevComponents.DotNetBar.ExpandChangeEventHandler(expandableSplitterUpperLower_ExpandedChanged);

            //Height of the column headers plus total datagrid rows height
            int DataGridViewHeightTemp = seriesDataGrid.ColumnHeadersHeight;
            // Only visible rows add to the height, so hidden channels do not enlarge the top
            // panel.
            for (int i = 0; i <= seriesDataGrid.Rows.Count - 1; i++)
            {
                if (seriesDataGrid.Rows[i].Visible) DataGridViewHeightTemp += seriesDataGrid.Rows[i].Height;
            }
            DataGridViewHeightTemp += this.LayoutGroup.Location.Y;
            DataGridViewHeightTemp += 30;
            //Height of the upper grid rows
            DataGridViewHeightTemp += (int)this.layoutTablePanel.RowStyles[0].Height;
            DataGridViewHeightTemp += (int)this.layoutTablePanel.RowStyles[1].Height;

            //Height of the lower grid rows
            DataGridViewHeightTemp += 30;

            //Total Height of the bottom legend panel
            MaxTotalHeight = DataGridViewHeightTemp;

            // Clamping rule: a stored value above the content height drops to it. A smaller value
            // rises to the content height if that is under half the control height, else to half.
            // Example: content 500, control 800 (half 400), stored 100 gives 400; stored 600 gives
            // 500; stored 500 is left unchanged.
            Int32.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("SplitContainerPropChart_HSplitterDistance", "0").settingValue, out Value1);

            if (Value1 > MaxTotalHeight)
            {
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("SplitContainerPropChart_HSplitterDistance", new LandaVik.AppLevelECTSetting(MaxTotalHeight.ToString()));
            }
            else if (Value1 < MaxTotalHeight)
            {
                if (MaxTotalHeight < ChartControlHeight / 2)
                {
                    ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("SplitContainerPropChart_HSplitterDistance", new LandaVik.AppLevelECTSetting(MaxTotalHeight.ToString()));
                }
                else
                {
                    ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("SplitContainerPropChart_HSplitterDistance", new LandaVik.AppLevelECTSetting((ChartControlHeight / 2).ToString()));
                }
            }

            // Read again so the clamped value, not the original one, is applied to the splitter.
            Int32.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("SplitContainerPropChart_HSplitterDistance", "0").settingValue, out Value1);

            this.channelGridPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.ChannelSplitter.Dock = System.Windows.Forms.DockStyle.Top;
            this.ChannelSplitter.SplitPosition = Value1;
            this.ChannelSplitter.Expanded = true;

            this.commonPropertiesSplitter.Dock = System.Windows.Forms.DockStyle.Right;
            this.channelProperties.Dock = System.Windows.Forms.DockStyle.Right;

            // Width of the collapsed properties bar, scaled by the custom font size for the
            // current screen multiplier.
            commonPropertiesSplitter.MinSize = (int)(23 * GallaNor.FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier));
            commonPropertiesSplitter.SplitPosition = (int)(23 * GallaNor.FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier));
            // Expanded only when the stored string equals "True" exactly, as
            // Convert.ToString(true) produces; a missing setting falls back to "False".
            this.commonPropertiesSplitter.Expanded = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CommonPropertiesSplitterIsExpanded", Convert.ToString(false)).settingValue == Convert.ToString(true);
            commonPropertiesSplitter.Refresh();

            commonPropertiesSplitter.MinSize = (int)(23 * GallaNor.FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier));
            commonPropertiesSplitter.SplitPosition = (int)(23 * GallaNor.FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier));
            // Attached only after all the splitter values are set, so those assignments never
            // reach the handler.
            commonPropertiesSplitter.ExpandedChanged += new DevComponents.DotNetBar.ExpandChangeEventHandler(expandableSplitterUpperLower_ExpandedChanged);

            SplitterHandlersAttached = true; //the handler is attached, so it is detached on the next layout change.
        }

        /// <summary>
        /// Docks the grid to the left of the chart and the properties bar along the bottom. When
        /// auto positioning is off, the stored VSplitterDistance is capped at two thirds of the
        /// control width. When it is on, this method does not move the channel splitter.
        /// </summary>
        private void ApplyVerticalLayout()
        {
            this.channelGridPanel.Dock = System.Windows.Forms.DockStyle.Left;
            this.ChannelSplitter.Dock = System.Windows.Forms.DockStyle.Left;

            //freeze the toolbar splitter
            if (SplitterHandlersAttached) commonPropertiesSplitter.ExpandedChanged -= new DevComponents.DotNetBar.ExpandChangeEventHandler(expandableSplitterUpperLower_ExpandedChanged);

            int Value1;
            if (!ChannelGridAndChartSplitAutoPosition)
            {
                Int32.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("SplitContainerPropChart_VSplitterDistance", "0").settingValue, out Value1);
                // Example: a control 900 wide caps the stored distance at 600, so a stored 700 is
                // rewritten to 600 and read back. The check is skipped while the owner form is
                // minimized, when the width may not be meaningful.
                if (OwnerForm.WindowState != FormWindowState.Minimized && Value1 > this.Width * 0.6666666666666666)
                {
                    ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("SplitContainerPropChart_VSplitterDistance", new LandaVik.AppLevelECTSetting(((int)(this.Width * 0.6666666666666666)).ToString()));
                    Int32.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("SplitContainerPropChart_VSplitterDistance", "0").settingValue, out Value1);
                }

                // Any exception from setting SplitPosition is swallowed, leaving the splitter
                // where it was; a collapsed splitter keeps its position untouched.
                try
                {
                    if (this.ChannelSplitter.Expanded) this.ChannelSplitter.SplitPosition = Value1;
                }
                catch { }
            }

            this.commonPropertiesSplitter.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.channelProperties.Dock = System.Windows.Forms.DockStyle.Bottom;

            // used to calculate the bottom bar legend height, so that it covers all the available space extended to its minimum
            int MaxTotalHeight;

            // The bottom bar's height is whatever the properties control reports plus a 10-pixel
            // margin, used both as its minimum and as its split position.
            MaxTotalHeight = channelProperties.BarOverallHeight() + 10;

            this.commonPropertiesSplitter.MinSize = MaxTotalHeight;
            this.commonPropertiesSplitter.SplitPosition = MaxTotalHeight;
            this.commonPropertiesSplitter.Expanded = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CommonPropertiesSplitterIsExpanded", Convert.ToString(false)).settingValue == Convert.ToString(true);
            commonPropertiesSplitter.Refresh();

            commonPropertiesSplitter.MinSize = MaxTotalHeight;
            commonPropertiesSplitter.SplitPosition = MaxTotalHeight;
            commonPropertiesSplitter.ExpandedChanged += new DevComponents.DotNetBar.ExpandChangeEventHandler(expandableSplitterUpperLower_ExpandedChanged);

            SplitterHandlersAttached = true; //the handler is attached, so it is detached on the next layout change.

            // change the image displayed by the util button
            SplitOrientationButton.Image = ZentaRio.Properties.Resources.downleft_18;
        }


        /// <summary>
        /// The GUID a chart series carries in its Tag (set when the series is added); "" for
        /// anything that is not a tagged series.
        /// </summary>
        private string GetGUIDFromObject(object sender)
        {
            return (sender as LightningChartLib.WinForms.Charting.SeriesXY.SeriesBaseXY)?.Tag as string ?? "";
        }

        /// <summary>
        /// Only constraint violations raised while the grid writes to its data source are silenced.
        /// Any other exception keeps the ThrowException value it arrived with.
        /// </summary>
        private void SeriesDataGrid_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            if (e.Exception is System.Data.ConstraintException)
            {// ignore
                e.ThrowException = false;
            }
        }

        private void ApplyLocalizedTexts()
        {
            // Item 0 must already exist in the combo box; this replaces its text rather than
            // adding an entry.
            LayOutComboBox.Items[0] = ElneTix.LanguageAndUIStaticClass.Tr("DefaultChannelList");
            PropertiesButton.ToolTipText = ElneTix.LanguageAndUIStaticClass.Tr("Properties");
            // Its image is a blank placeholder here: the button shows its name.
            PropertiesButton.Text = PropertiesButton.ToolTipText;
            deviceInfoButton.ToolTipText = ElneTix.LanguageAndUIStaticClass.Tr("DeviceInfo");
            LayoutGroup.Text = ElneTix.LanguageAndUIStaticClass.Tr("LayoutGroup");
            HideAll.Text = ElneTix.LanguageAndUIStaticClass.Tr("Hide_all");
            ShowAll.Text = ElneTix.LanguageAndUIStaticClass.Tr("Show_all");
            manage.Text = ElneTix.LanguageAndUIStaticClass.Tr("Manage");
            ChannelCompactButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("Compact");
            DetailsCompactButton.Text = ElneTix.LanguageAndUIStaticClass.Tr("CompactDetails");
            ConfigureToolStripButton.ToolTipText = ElneTix.LanguageAndUIStaticClass.Tr("ColumnConfiguration");
            EsportaInModello.ToolTipText = ElneTix.LanguageAndUIStaticClass.Tr("ExportCTT");
            importTemplateButton.ToolTipText = ElneTix.LanguageAndUIStaticClass.Tr("ImportCTT");
            EliminaModello.ToolTipText = ElneTix.LanguageAndUIStaticClass.Tr("RemoveLayout");

            // column name and translation key; a null key leaves the header empty
            string[,] columnHeaders = new string[,]
            {
                { "SideC", "FileIndex" },
                { "ChannelDisplayNameC", "ChName" },
                { "ChannelNameC", "ChFactoryName" },
                { "DeviceNameC", "ChDeviceName" },
                { "IDSymbolC", "ChIDSymbol" },
                { "ManagedC", "Managed" },
                { "VisibleC", "Visible" },
                { "AxisIsVisibleC", "AxisIsVisible" },
                { "MinimumC", "Minimum_YAxis" },
                { "MaximumC", "Maximum_YAxis" },
                { "MinimumValueC", "Minimum_Value" },
                { "MaximumValueC", "Maximum_Value" },
                { "ColorC", null },
                { "FormatC", "Format" },
                { "FormulaC", "Formula" },
                { "SamplingRateC", "SamplingRate" },
                { "SegmentC", "Segment" },
                { "ThicknessC", "Thickness" },
                { "LineTypeC", "LineType" },
                { "UnitC", "Unit" },
                { "Value1C", "Value_s1" },
                { "DifferenceC", "Difference_C1V_C2V" },
                { "AverageBetweenCursorsC", "Average_C1V_C2V" },
                { "MinimumBetweenCursorsC", "Minimum_C1V_C2V" },
                { "MaximumBetweenCursorsC", "Maximum_C1V_C2V" },
                { "Value2C", "Value_s2" }
            };

            // Grid columns that are not present are skipped, so the table may list more columns
            // than the grid has.
            for (int i = 0; i < columnHeaders.GetLength(0); i++)
            {
                string columnName = columnHeaders[i, 0];
                string textKey = columnHeaders[i, 1];
                if (seriesDataGrid.Columns.Contains(columnName))
                {
                    seriesDataGrid.Columns[columnName].HeaderText = textKey == null ? "" : ElneTix.LanguageAndUIStaticClass.Tr(textKey);
                }
            }
        }

        /// <summary>
        /// Compares the maximum sampling rate of every managed, visible MAIN-side series against
        /// the first one whose rate is non-zero, within the tolerance from GetTolleranzaTempi. With
        /// no matching series, or only one, it returns true. Example: with a tolerance of 0.01,
        /// rates 100 and 100.005 match, while 100 and 50 stop the loop and return false.
        /// </summary>
        public bool AllChannelsHaveTheSameSamplingRate()
        {
            bool sameRate = true;
            double referenceRate = 0;
            int index = 0;
            // The keys are taken into a list before the loop, so the loop indexes that list rather
            // than the live key collection.
            List<string> usefulKeyList = SeriesData.GetACopyOfPrivateDictionary().Keys.ToList();
            int Count = usefulKeyList.Count;
            while (index < Count)
            {
                string Key = usefulKeyList[index];
                if (SeriesData.GetManaged(Key) && SeriesData.GetSeriesVisible(Key) && SeriesData.GetSide(Key) == ElneTix.CommonEnums.SIDE.MAIN)
                {
                    // A reference of 0 means none is chosen yet; a series whose rate is 0 never
                    // becomes the reference, and the next series takes its place.
                    if (referenceRate == 0)
                        referenceRate = SeriesData.GetMaximumSamplingRate(Key);
                    else if (Math.Abs(referenceRate - SeriesData.GetMaximumSamplingRate(Key)) > ElneTix.TimeAndFrequencyStaticClass.GetTolleranzaTempi())
                    {
                        sameRate = false;
                        break;
                    }
                }
                index += 1;
            }
            return sameRate;
        }

        /// <summary>
        /// Checks every series, whatever its managed, visible or side state. An empty collection
        /// returns true.
        /// </summary>
        public bool NoFloatChannel()
        {
            foreach (var Key in SeriesData.GetACopyOfPrivateDictionary().Keys)
            {
                if (SeriesData.GetIsFloat(Key))
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Returns the flag of only the first key enumerated; the other series are not consulted.
        /// An empty collection counts as variable.
        /// </summary>
        public bool IsSamplingRateVariable()
        {
            if (SeriesData.Count() == 0) return true;
            foreach (var Key in SeriesData.GetACopyOfPrivateDictionary().Keys)
            {
                return SeriesData.GetSamplingRateIsVariable(Key);
            }
            return true;
        }

        /// <summary>
        /// Resamples every managed, visible MAIN-side series to one constant rate and rewrites them
        /// on the chart. The series with the highest maximum rate supplies the time axis and point
        /// count. The chart bands are saved before ResampleChannels and written back afterwards. It
        /// returns false, without refreshing the grid, when no eligible series has a positive rate.
        /// </summary>
        public bool ConvertToConstantSamplingRate()
        {
            Dictionary<string, SimpleSeriesDataClass> usefulKeyList = SeriesData.GetACopyOfPrivateDictionary();

            Dictionary<string, ElneTix.MemoryBasedChannel> NewYValuesDictionary = new Dictionary<string, ElneTix.MemoryBasedChannel>();
            // Passed by ref; after a successful resampling it holds the rate written to every
            // converted series.
            double SelectedSamplingRateHz = 1;
            double HighestSamplingRate = 0;
            string referenceChannelkey = "";

            foreach (var Key in usefulKeyList.Keys)
            {
                if (SeriesData.GetManaged(Key) && SeriesData.GetSeriesVisible(Key) && SeriesData.GetSide(Key) == ElneTix.CommonEnums.SIDE.MAIN)
                {
                    double MaximumSamplingRate = SeriesData.GetMaximumSamplingRate(Key);
                    // The strict comparison keeps the first series found when two share the
                    // highest rate.
                    if (MaximumSamplingRate > HighestSamplingRate)
                    {
                        HighestSamplingRate = MaximumSamplingRate;
                        referenceChannelkey = Key;
                    }
                }
            }
            if (HighestSamplingRate == 0) return false;

            // The new X channel is sized from the reference series' X count and filled with its
            // chart X values. Every Y channel below is sized to that same count.
            var NewXValuesChannel = new ElneTix.MemoryBasedChannel(SeriesData.GetXValuesCount(referenceChannelkey));
            NewXValuesChannel.SetValues(GetChartXValuesFromGUID(mainChart, referenceChannelkey));

            int NewTotalcount = SeriesData.GetXValuesCount(referenceChannelkey);

            //add an item to the new dictionary with the software channels
            Dictionary<string, ElneTix.MemoryBasedChannel> PlottableSeriesOnChartDict = new Dictionary<string, ElneTix.MemoryBasedChannel>();
            //Add only valid series
            foreach (var Key in usefulKeyList.Keys)
            {
                if (SeriesData.GetManaged(Key) && SeriesData.GetSeriesVisible(Key) && SeriesData.GetSide(Key) == ElneTix.CommonEnums.SIDE.MAIN)
                {
                    // SetEnabled receives true here, because only managed series pass the filter
                    // above.
                    var YValuesChannelTemp = new ElneTix.MemoryBasedChannel(NewTotalcount);
                    YValuesChannelTemp.SetValues(GetYValuesFromGUID(mainChart, Key));
                    YValuesChannelTemp.SetEnabled(SeriesData.GetManaged(Key));
                    //Add only plottable series
                    PlottableSeriesOnChartDict.Add(Key, YValuesChannelTemp);

                    // An empty channel of the target size that ResampleChannels fills through the
                    // dictionary passed by ref.
                    var YValuesInterpolatedChannel = new ElneTix.MemoryBasedChannel(NewTotalcount);
                    NewYValuesDictionary.Add(Key, YValuesInterpolatedChannel);
                }
            }

            //Bands - before operations

            List<ElneTix.BandClass> BackupBandC1Values = new List<ElneTix.BandClass>();
            BackupBandC1Values.Clear();

            // Each band's begin, end and index are saved from both charts. The lists are passed by
            // ref, so ResampleChannels can adjust or replace them before they are written back by
            // index.
            for (int i = 0; i <= mainChart.ViewXY.Bands.Count - 1; i++)
            {
                ElneTix.BandClass TempBand = new ElneTix.BandClass(mainChart.ViewXY.Bands[i].ValueBegin, mainChart.ViewXY.Bands[i].ValueEnd, i);
                BackupBandC1Values.Add(TempBand);
            }

            List<ElneTix.BandClass> BackupBandC2Values = new List<ElneTix.BandClass>();
            BackupBandC2Values.Clear();

            for (int i = 0; i <= overviewChart.ViewXY.Bands.Count - 1; i++)
            {
                ElneTix.BandClass TempBand = new ElneTix.BandClass(overviewChart.ViewXY.Bands[i].ValueBegin, overviewChart.ViewXY.Bands[i].ValueEnd, i);
                BackupBandC2Values.Add(TempBand);
            }

            ElneTix.MemoryBasedChannel NewTimesChannelInterp = null;
            // NewTimesChannelInterp starts null and is read below only when operationDone is true,
            // as the resampled time channel.
            bool operationDone = this.ResampleChannels(NewTotalcount, Duration[0], HighestSamplingRate, true, ref SelectedSamplingRateHz, NewXValuesChannel, ref NewTimesChannelInterp, PlottableSeriesOnChartDict, ref NewYValuesDictionary, ref BackupBandC1Values, ref BackupBandC2Values);

            if (operationDone)
            {
                // All eligible series are cleared before any new points are appended.
                foreach (var Key in usefulKeyList.Keys)
                {
                    if (SeriesData.GetManaged(Key) && SeriesData.GetSeriesVisible(Key) && SeriesData.GetSide(Key) == ElneTix.CommonEnums.SIDE.MAIN)
                    {
                        ClearSeriesData(Key);
                    }
                }

                foreach (var Key in usefulKeyList.Keys)
                {
                    if (SeriesData.GetManaged(Key) && SeriesData.GetSeriesVisible(Key) && SeriesData.GetSide(Key) == ElneTix.CommonEnums.SIDE.MAIN)
                    {
                        double[] NewTimesChannelInterplValues = new double[0];
                        // If a channel cannot return its values, message 51 is shown and the loop
                        // stops. The series not yet reached keep the cleared state from the loop
                        // above.
                        if (!NewTimesChannelInterp.GetValues(ref NewTimesChannelInterplValues))
                        {
                            string[] strList = null;
                            ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, 51, strList);
                            break;
                        }
                        double[] InterpolatedYValues = new double[0];
                        if (!NewYValuesDictionary[Key].GetValues(ref InterpolatedYValues))
                        {
                            string[] strList = null;
                            ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, 51, strList);
                            break;
                        }

                        AppendPoints(Key, NewTimesChannelInterplValues, InterpolatedYValues);

                        // After conversion the average, minimum and maximum rates all equal the
                        // selected constant rate, and the series is no longer marked variable.
                        SeriesData.SetSamplingRateIsVariable(Key, false);
                        SeriesData.SetAverageSamplingRate(Key, SelectedSamplingRateHz);
                        SeriesData.SetMinimumSamplingRate(Key, SelectedSamplingRateHz);
                        SeriesData.SetMaximumSamplingRate(Key, SelectedSamplingRateHz);
                    }
                }

                // Reload Ch1 bands
                if (BackupBandC1Values != null)
                    for (int j = 0; j < BackupBandC1Values.Count; j++)
                    {
                        // Bands are addressed by the index saved at backup, so the charts must
                        // still hold at least that many bands.
                        ElneTix.BandClass TempBand = BackupBandC1Values[j];
                        mainChart.ViewXY.Bands[TempBand.BandIndex].ValueBegin = TempBand.StartValue;
                        mainChart.ViewXY.Bands[TempBand.BandIndex].ValueEnd = TempBand.EndValue;
                    }

                // Reload Ch2 bands
                if (BackupBandC2Values != null)
                    for (int j = 0; j < BackupBandC2Values.Count; j++)
                    {
                        ElneTix.BandClass TempBand = BackupBandC2Values[j];
                        overviewChart.ViewXY.Bands[TempBand.BandIndex].ValueBegin = TempBand.StartValue;
                        overviewChart.ViewXY.Bands[TempBand.BandIndex].ValueEnd = TempBand.EndValue;
                    }
            }

            // The grid and chart visibility are refreshed even when resampling did not happen, and
            // the method returns false in that case.
            UpdateSeriesDataGrid(true);
            RegenChartSeriesAndAxesVisibility_WithChartUpdate();

            // The shared X buffer is emptied after the grid and chart refresh, whether or not
            // resampling happened.
            Array.Resize(ref XValuesBuffer, 0);
            return operationDone;
        }
        #endregion

    }
}
