/*
 * Loads, stores and applies the chart display options and the acquisition controls of the main
 * form. LoadDisplaySettings reads each saved general setting, sets the matching menu check and
 * form field, and pushes the value to the chart. The menu handlers change that field, write it
 * back as "True"/"False" or a number, and push it to the chart again, so field, menu check and
 * stored setting stay in step. UpdateChartStatus and the zoom handlers derive menu state from
 * chart checks. SendAcquisitionSettings reads the base period, then sends trigger, period/buffer
 * usage and channel list to the device in that order, stopping at the first failing send.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar.SuperGrid;
using DevComponents.DotNetBar.SuperGrid.Style;
using DevComponents.DotNetBar;
using TorriRix;
using ElneTix;
using ZentaRio;
using LandaVik;
using System.Linq;

namespace EvteLio
{
    public partial class FrmMDI : System.Windows.Forms.Form
    {
        /// <summary>
        /// Both conditions must hold, a device set and an oscilloscope configuration loaded, before
        /// any acquisition or trigger control is enabled; otherwise all eight controls are disabled
        /// together.
        /// </summary>
        private void ApplyPropertiesToGraphMenu()
        {
            if (ProjectLibrary.deviceIsSet && ProjectLibrary.oscilloscopeConfigurationIsLoaded)
            {
                BasePeriodMultiplier.Enabled = true;
                DataPercentage.Enabled = true;
                DataPercentageAfterTrigger.Enabled = true;
                // Run and Start/Stop need between 1 and MaximumChannelCount selected channels
                // inclusive. Example: with a maximum of 4, selecting 0 or 5 channels disables both
                // buttons, while 1 to 4 enables them.
                SingleRunButton.Enabled = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count > 0 && ProjectLibrary.MyOscilloscope.
                    selectedChannelFactoryNamesList.Count <= ProjectLibrary.MyOscilloscope.MaximumChannelCount;
                StartStopButton.Enabled =ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count > 0 && ProjectLibrary.MyOscilloscope.
                    selectedChannelFactoryNamesList.Count <= ProjectLibrary.MyOscilloscope.MaximumChannelCount;
                // The message appears only when too many channels are selected. With zero channels
                // the buttons are still disabled, but the message is cleared and hidden.
                if ( ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count > ProjectLibrary.MyOscilloscope.MaximumChannelCount)
                {

                    // The order is selected count first, then the maximum, as positional values
                    // for the "TooManyChannelsSelected" translation. Example: 5 selected with a
                    // maximum of 4 gives {"5", "4"}.
                    string[] param = new string[] {ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count .ToString()
                    ,ProjectLibrary.MyOscilloscope.MaximumChannelCount .ToString()};
                    InfoMessage.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("TooManyChannelsSelected", param);
                    InfoMessage.Visible = true;
                    // Refresh repaints the message and the activation bar right away rather than
                    // waiting for the next paint.
                    InfoMessage.Refresh();
                    activationBar.Refresh();
                }
                else
                {
                    InfoMessage.Text = "";
                    InfoMessage.Visible = false;
                    InfoMessage.Refresh();
                    activationBar.Refresh();
                }
                TriggerChannelNameList.Enabled = true;
                TriggerChannelValue.Enabled = true;
                TriggerType.Enabled = true;
            }
            else
            {
                BasePeriodMultiplier.Enabled = false;
                DataPercentage.Enabled = false;
                DataPercentageAfterTrigger.Enabled = false;
                SingleRunButton.Enabled = false;
                StartStopButton.Enabled = false;
                TriggerChannelNameList.Enabled = false;
                TriggerChannelValue.Enabled = false;
                TriggerType.Enabled = false;
            }
        }

        /// <summary>
        /// The order of steps matters: background and layout are applied first, then cursors, flags
        /// and grid colour, and the grid lines are regenerated only at the end, after every value
        /// they depend on has been set.
        /// </summary>
        private void LoadDisplaySettings()
        {


            // This is an exact string comparison with "True", the form bool.ToString produces and
            // SetWhiteBackground stores. A missing setting defaults to "True"; any other stored
            // text, even "true", selects the dark background.
            if (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting( "WhiteBackground","True").settingValue == true.ToString())
            {
                // Both Set methods write WhiteBackground back to the settings, so loading rewrites
                // the value it just read.
                SetWhiteBackground();
            }
            else
            {
                SetDarkBackground();
            }
         


            // This runs on every load whatever was stored, so CommonLayout is always rewritten as
            // "True" and the common-layout menu item is checked.
            EnableCommonLayout();



            int tempint = 1;
            // int.TryParse sets tempint to 0 when the text is not a number, so the initial 1 does
            // not survive a failed parse, and control falls to the default branch.
            int.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting( "Cursorwidth", "1").settingValue, out tempint);
            switch (tempint)
            {
                case 1:
                    CursorWidth3.Checked = false;
                    CursorWidth5.Checked = false;
                    CursorWidth1.Checked = true;
                    break;
                case 3:
                    CursorWidth1.Checked = false;
                    CursorWidth5.Checked = false;
                    CursorWidth3.Checked = true;
                    break;
                case 5:
                    CursorWidth1.Checked = false;
                    CursorWidth3.Checked = false;
                    CursorWidth5.Checked = true;
                    break;
                // Any width other than 1, 3 or 5 is reset. Example: a stored "7", or "abc" parsed
                // as 0, writes "1" back and checks the width-1 item.
                default:
                    SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting(  "Cursorwidth"
                        , new AppLevelECTSetting("1"));
                    CursorWidth3.Checked = false;
                    CursorWidth5.Checked = false;
                    CursorWidth1.Checked = true;
                    break;
            }

            // The setting is read again after the switch because the default branch may have just
            // rewritten it. This keeps cursorWidth equal to the width whose menu item is checked.
            int.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting( "Cursorwidth", "1").settingValue, out cursorWidth);
            chart.RigeneraCursori(cursorWidth);



            int.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting( "Cursorcount", "1").settingValue, out cursorCount);
            // Only a stored 2 selects two cursors. Any other number, or text that does not parse,
            // gives one cursor on the chart and in the menu.
            if (cursorCount == 2)
            {
                cursor1ToolStripMenuItem.Checked = false;
                cursor2ToolStripMenuItem.Checked = true;
                chart.SetCursorsCount(2);
            }
            else
            {
                cursor1ToolStripMenuItem.Checked = true;
                cursor2ToolStripMenuItem.Checked = false;
                chart.SetCursorsCount(1);
            }


            // The same pattern repeats below: read with a default, parse into the form field,
            // mirror it on the menu check, then push it to the chart. bool.TryParse ignores case
            // but yields false for any text it can't parse, so a corrupt value turns the option
            // off even when its default is True.
            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("ChartToolTip", bool.TrueString).settingValue, out showChartToolTip);
            TTHelpMenu.Checked = showChartToolTip;
           
                chart.SetToolTips(showChartToolTip);
           
          


            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("YValuesAreInterpolated", bool.TrueString).settingValue, out yValuesAreInterpolated);
            YValuesAreInterpolated.Checked = yValuesAreInterpolated;
           
                chart.SetYValuesAreInterpolated(yValuesAreInterpolated);
          


            // Unlike the options above, the two current-value displays default to off when no
            // setting exists.
            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CurrentValuesOnChartBackground", bool.FalseString).settingValue, out currentValuesOnChartBackground);
            ValuesOnChartBackgroundMenu.Checked = currentValuesOnChartBackground;
           
             chart.SetCurrentValuesOnChartBackground(currentValuesOnChartBackground);
          


            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting( "CurrentValuesOnBalloon", bool.FalseString).settingValue, out currentValuesOnBalloon);
            ValuesOnBalloonMenu.Checked = currentValuesOnBalloon;
           
                chart.SetCurrentValuesOnBalloon(currentValuesOnBalloon);
          


            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting( "AutoSplitPosition", bool.TrueString).settingValue, out autoSplitPosition);
            AutoSplitPositionMenu.Checked = autoSplitPosition;
           
                chart.SetAutoSplitPosition(autoSplitPosition);
          


            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting( "ApplySavedChannelProperties", bool.TrueString).settingValue, out applySavedChannelProperties);
            ApplySavedChannelPropertiesMenu.Checked = applySavedChannelProperties;
           
                chart.SetApplySavedChannelProperties(applySavedChannelProperties);
          


            // The default is the OLE value of LightGray written as decimal text, the same form
            // OnAxisGridLineColorClicked stores.
            string myStringColor = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting(
                "AxisGridLineColor", Convert.ToInt32(ColorTranslator.ToOle(Color.LightGray)).ToString()).settingValue;
            // A value that is not numeric throws in Convert.ToInt32. The catch keeps the previous
            // axisGridLineColor, and that colour is still applied below.
            try
            {
                // Text outside the Int32 range also throws, as an overflow, and is caught the same
                // way.
                axisGridLineColor = ColorTranslator.FromOle(Convert.ToInt32(myStringColor));
            }
            catch { }
           
                chart.AxisGridLineColor = axisGridLineColor;
           


            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting( "ShowXAxisGridLines", bool.TrueString).settingValue, out showXAxisGridLines);
            showXAxisGridLinesMenu.Checked = showXAxisGridLines;
           
                chart.ShowXAxisGridLines = showXAxisGridLines;
            


            bool.TryParse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting( "ShowYAxesGridLines", bool.TrueString).settingValue, out showYAxesGridLines);
            showYAxesGridLinesMenu.Checked = showYAxesGridLines;
           
                chart.ShowYAxesGridLines = showYAxesGridLines;


                // Both grid-line sets are rebuilt here once, after visibility flags and colour
                // have all been assigned.
                chart.RegenXAxisGridLines();
                chart.RegenYAxesGridLines();
            chart.SetSeriesSegment(); 
        }

        /// <summary>
        /// The four chart checks are taken once at the start and reused for every menu state and
        /// tooltip below, so they all reflect the same moment.
        /// </summary>
        private void UpdateChartStatus()
        {
            bool anyChart = chart.GetSeriesCount() > 0;
            bool sameFrequency = chart.AllChannelsHaveTheSameSamplingRate();

            bool timesAreAllignedWithSamplingRate = chart.SamplignTimesAreAlignedCode();
            bool noChannelIsFloat = chart.NoFloatChannel();

            CursorsMenuItem.Visible = anyChart;

            PrintToolStripMenuItem.Enabled = anyChart;

            // Export is enabled only when the chart has exactly one side. Two sides disable it
            // even when series exist.
            ExportToolStripMenuItem.Enabled = anyChart
                && chart.GetSideCount() == 1;

            // Duration[0] > 0 is the "sampling times are defined" condition. CSV and MDF export
            // need it together with equal sampling rates and aligned sampling times.
            ExportToCsvFileToolStripMenuItem.Enabled = chart.Duration[0] > 0.0 &
                sameFrequency
                & timesAreAllignedWithSamplingRate;

            ExportToMDFFileToolStripMenuItem.Enabled = chart.Duration[0] > 0.0
              & sameFrequency
              & timesAreAllignedWithSamplingRate;

            if (chart != null)
            {
                // Each tooltip lists every condition with its check symbol, so the user can see
                // which one blocks an export. Only the CSV and MDF items get their Enabled state
                // from this method.
                ExportToCsvFileToolStripMenuItem.ToolTipText = "1) " + 
                    LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : " 
                    + (ProjectLibrary.CheckSymbol( chart.Duration[0]>0.0)) + Environment.NewLine
                    + "2) " + LanguageAndUIStaticClass.Tooltip_tr("allchannelshavethesamesamplingrate") + " : " +
                    ProjectLibrary.CheckSymbol(sameFrequency )  + Environment.NewLine
                    + "3) " + LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " +
                    ProjectLibrary.CheckSymbol(timesAreAllignedWithSamplingRate); 
            }

            if (chart != null)
            {
                // Only the tooltip is set for the EBL item here; its Enabled state is not changed
                // by this method.
                ExportToEBLfileToolStripMenuItem.ToolTipText = "1) " + 
                    LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : "
                    + (ProjectLibrary.CheckSymbol(chart.Duration[0] > 0.0)) + Environment.NewLine
                    + "2) " + LanguageAndUIStaticClass.Tooltip_tr("allchannelshavethesamesamplingrate") + " : " +
                    ProjectLibrary.CheckSymbol(sameFrequency) + Environment.NewLine
                    + "3) " + LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " +
                    ProjectLibrary.CheckSymbol(timesAreAllignedWithSamplingRate);
            }

            if (chart != null)
            {
                ExportToMDFFileToolStripMenuItem.ToolTipText = "1) " +
                    LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : "
                    + (ProjectLibrary.CheckSymbol(chart.Duration[0] > 0.0)) + Environment.NewLine
                    + "2) " + LanguageAndUIStaticClass.Tooltip_tr("allchannelshavethesamesamplingrate") + " : " +
                   ProjectLibrary.CheckSymbol(sameFrequency) + Environment.NewLine
                    + "3) " + LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " +
                    ProjectLibrary.CheckSymbol(timesAreAllignedWithSamplingRate);
            }

            if (chart != null)
            {
                // The 2D export tooltip adds a fourth condition, that no channel is a float
                // channel.
                ExportTo2DFormatToolStripMenuItem.ToolTipText = "1) " +
                    LanguageAndUIStaticClass.Tooltip_tr("samplingtimesaredefined") + " : "
                                        + (ProjectLibrary.CheckSymbol(chart.Duration[0] > 0.0)) + Environment.NewLine
                    + "2) " + LanguageAndUIStaticClass.Tooltip_tr("allchannelshavethesamesamplingrate") + " : " +
                    ProjectLibrary.CheckSymbol(sameFrequency) + Environment.NewLine
                    + "3) " + LanguageAndUIStaticClass.Tooltip_tr("samplingtimesarealigned") + " : " +
                    ProjectLibrary.CheckSymbol(timesAreAllignedWithSamplingRate) + Environment.NewLine
                    + "4) "+ LanguageAndUIStaticClass.Tooltip_tr("nofloatchannel") + " : " + ProjectLibrary.CheckSymbol(noChannelIsFloat);
            }

            // The zoom count includes the base view, so the label shows count minus one. Example:
            // a count of 3 shows "(2)" and the item is visible; a count of 1 hides it.
            // UndoLastZoom and OnChartZoomChanged repeat this rule and must stay in step with it.
            pz.Visible = chart.ZoomHandler.GetZoomCount() > 1;

            pz.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("PreviousZoom")
                + "(" + (chart.ZoomHandler.GetZoomCount() - 1).ToString() + ")";

            ZoomOutToolStripMenuItem.Visible = chart.ZoomHandler.GetZoomCount() > 1;
        }

        private void WhiteBackgroundMenu_Click(System.Object sender, System.EventArgs e)
        {
            SetWhiteBackground();
        }

        /// <summary>
        /// The checks and the stored setting are updated before SetBackgroundColor, which is passed
        /// no colour; the only state changed beforehand is these menu checks and the
        /// WhiteBackground setting.
        /// </summary>
        private void SetWhiteBackground()
        {
            WhiteBackgroundMenu.Checked = true;
            BlackBackgroundMenu.Checked = false;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting( "WhiteBackground", new LandaVik.AppLevelECTSetting(true.ToString()));
                chart.SetBackgroundColor();
           
        }

        private void OnDarkBackgroundClicked(System.Object sender, System.EventArgs e)
        {
            SetDarkBackground();
        }

        /// <summary>
        /// This mirrors SetWhiteBackground, storing "False" instead of "True".
        /// </summary>
        private void SetDarkBackground()
        {
            BlackBackgroundMenu.Checked = true;
            WhiteBackgroundMenu.Checked = false;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting(  "WhiteBackground", new LandaVik.AppLevelECTSetting(false.ToString()));
                chart.SetBackgroundColor();
           
        }

        private void OnCommonLayoutClicked(System.Object sender, System.EventArgs e)
        {
            EnableCommonLayout();
        }

        /// <summary>
        /// The two layout menu items act as a pair: the file-based item is unchecked whenever the
        /// common one is checked.
        /// </summary>
        private void EnableCommonLayout()
        {
            FileBasedLayoutListMenu.Checked = false;
            CommonLayoutListMenu.Checked = true;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting( "CommonLayout", new LandaVik.AppLevelECTSetting(true.ToString()));
        }



        /// <summary>
        /// Does nothing; any event wired to it is absorbed.
        /// </summary>
        private void OnIgnoredEvent(object sender, EventArgs e)
        {
        }

        private void DeviceList_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Index changes made while the list is disabled are ignored, so changing the selection
            // while it is disabled does not call ChooseDevice.
            if (!DeviceList.Enabled)
                return;

            ChooseDevice();
        }

        private void OnChannelGridCellValueChanged(object sender 
            , GridCellValueChangedEventArgs e)
        {

            // The grid is disabled while LoadChartConfiguration runs, so no further cell edit can
            // start a second reload before the first one finishes.
            if (channelEnablingGrid.PrimaryGrid.Columns[e.GridCell.ColumnIndex].Name == "EnabledChannel" ||
            channelEnablingGrid.PrimaryGrid.Columns[e.GridCell.ColumnIndex].Name == "AutoScale")
            {
                channelEnablingGrid.Enabled = false;
                LoadChartConfiguration();
                channelEnablingGrid.Enabled = true;
            }

            // Only the enable column changes which channels are acquired, so only that column
            // refreshes the start button.
            if (channelEnablingGrid.PrimaryGrid.Columns[e.GridCell.ColumnIndex].Name == "EnabledChannel")
            {
                RefreshStartButton();
            }


            // Every cell change in any column clears the history rows and disables export, because
            // the history no longer matches the grid.
            history.PrimaryGrid.Rows.Clear();
            ExportItem.Enabled = false;


        }

        private void OnStartAcquisitionClicked(object sender, System.EventArgs e)
        {
            // UInt64.MinValue is 0, so the run counter restarts from zero on each manual start.
            runsStarted = UInt64.MinValue;
            autoRestart = false;
            SendAcquisitionSettings();
            // The buttons switch to the Stop state only if refreshTimer is running after the call.
            // If a step failed before acquisition began and the timer was not running, the buttons
            // stay unchanged.
            if (refreshTimer.Enabled)
            {
                SingleRunButton.Enabled = false;
                StartStopButton.Symbol = "\uF04D";
                StartStopButton.Text = "Stop";
            }
        }

        private void SendAcquisitionSettings()
        {
            // When the timer is already running, nothing is sent to the device; only isAcquiring
            // is set.
            if (refreshTimer.Enabled)
            {
                isAcquiring = true;
                return;
            }
            // A new error list is created on each attempt, so it starts empty for this attempt.
            ProjectLibrary.OscilloscopeErrorList = new List<ProjectLibrary.OscilloscopeError>();
            isAcquiring = false;

            if (!ProjectLibrary.ApriComunicazione())
            {
                ProjectLibrary.ShowErrors(this);
                return;
            }
            string tempvalstr = "";
            ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_PediodAddress.name, ref tempvalstr);
            basePeriodValue = 0.0;
            // A "#" reply marks a failed read. The error is recorded and the base period is shown
            // as "#", but the method still goes on to send the trigger.
            if (tempvalstr == "#")
            {
                ProjectLibrary.OscilloscopeErrorList.Add(ProjectLibrary.OscilloscopeError.UnableToCommunicateWithTheDevice);
                BasePeriod.Text = "#";
            }
            else
            {
                bool errconversion = false;
                // The value read is divided by 1000 before display. Example: "2500" gives 2.5,
                // shown with two significant decimals and "." as the separator.
                basePeriodValue = LandaVik.StringModule.ValVirgoleDouble(tempvalstr, ref errconversion) / 1000.0;
                BasePeriod.Text = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(basePeriodValue, 2, ".");
            }
            // The trigger type is the combo box index cast to byte, so the order of its entries
            // defines the codes sent. An index of -1 wraps to 255 under C#'s default unchecked
            // conversion.
            if (!ProjectLibrary.MyOscilloscope.SendTrigger(TriggerChannelNameList.Text, (byte)TriggerType.SelectedIndex,
                TriggerChannelValue.Text))
            {
                ProjectLibrary.ShowErrors(this);
                return;
            }
            // Convert.ToInt32 throws on text that is not a whole number, and nothing in this
            // method catches that.
            ProjectLibrary.MyOscilloscope.SendPeriodAndDataBufferUsage(Convert.ToInt32(BasePeriodMultiplier.Text), Convert.ToInt32(DataPercentage.Text)
                , Convert.ToInt32(DataPercentageAfterTrigger.Text));
            // BeginAcquisitionUi is reached only on this path, after the trigger, period/buffer
            // and channel list have all been sent.
            if (ProjectLibrary.MyOscilloscope.SendAcquiredChannelsList())
            {
                BeginAcquisitionUi();
                return;
            }
            else
            {
                ProjectLibrary.ShowErrors(this);
            }

        }

        private void OnPreviousZoomClicked(object sender, EventArgs e)
        {
            UndoLastZoom();
        }

        private void UndoLastZoom()
        {
            // The guard keeps the base view: it is never removed, so at least one entry always
            // remains.
            if (chart.ZoomHandler.GetZoomCount() > 1)
            {
                double Zoom_XleftVal = 0.0;
                double Zoom_XrightVal = 0.0;
                // RemoveLastZoom returns the X range to go back to through the two ref values, and
                // that range is then applied to the chart.
                chart.ZoomHandler.RemoveLastZoom(ref Zoom_XleftVal, ref Zoom_XrightVal);
                chart.PerformProgrammaticMainChartXRange(Zoom_XleftVal, Zoom_XrightVal);
                pz.Visible = chart.ZoomHandler.GetZoomCount() > 1;
                pz.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("PreviousZoom")
                    + "(" + ( chart.ZoomHandler.GetZoomCount() - 1).ToString() + ")";
                ZoomOutToolStripMenuItem.Visible = chart.ZoomHandler.GetZoomCount() > 1;
            }
        }

        private void OnFullViewClicked(object sender, EventArgs e)
        {
            // Passes true when the chart has two sides, so the reset covers both of them.
            chart.ResetFullView(chart.GetSideCount()==2);

        }

        /// <summary>
        /// The sender is cast to ELVENOChart, so this handler must be attached only to ELVENOChart
        /// events.
        /// </summary>
        private void OnChartZoomChanged(object sender, EventArgs e)
        {
            pz.Visible = ((ELVENOChart)sender).ZoomHandler.GetZoomCount()>1;
            pz.Text = LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("PreviousZoom")
                + "(" + (((ELVENOChart)sender).ZoomHandler.GetZoomCount()-1).ToString()+ ")";
            ZoomOutToolStripMenuItem.Visible = ((ELVENOChart)sender).ZoomHandler.GetZoomCount()>1;
        }

        /// <summary>
        /// As with OnChartZoomChanged, the sender is cast to ELVENOChart. The current form layout
        /// is reapplied on each resize.
        /// </summary>
        private void OnChartResize(object sender, EventArgs e)
        {
            ((ELVENOChart)sender).Apply_CurrentFormLayout();
        }

        private void OnChartStatusRefresh(object sender, EventArgs e)
        {
            
            // Chart status changes recompute all export and zoom menu states in one place.
            UpdateChartStatus();

        }

        /// <summary>
        /// The showXAxisGridLines field holds the X-axis grid state. The new state is saved as "True" or
        /// "False", the same form LoadDisplaySettings parses.
        /// </summary>
        private void OnToggleXAxisGridLines(object sender, EventArgs e)
        {
            // Example: when off, one click stores "True", sets the chart flag and rebuilds the X
            // lines.
            showXAxisGridLines = !showXAxisGridLines;
            string tempstr;
            if (showXAxisGridLines)
            { tempstr = true.ToString(); }
            else
            { tempstr = false.ToString(); }
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting( "ShowXAxisGridLines", new LandaVik.AppLevelECTSetting(tempstr));
                chart.ShowXAxisGridLines = showXAxisGridLines;
                // Only the X-axis lines are rebuilt here; the Y-axis lines are left as they are.
                chart.RegenXAxisGridLines();
        }

        /// <summary>
        /// The showYAxesGridLines field holds the Y-axes grid visibility.
        /// </summary>
        private void OnToggleYAxesGridLines(object sender, EventArgs e)
        {
            showYAxesGridLines = !showYAxesGridLines;
            string tempstr;
            if (showYAxesGridLines)
            { tempstr = true.ToString(); }
            else
            { tempstr = false.ToString(); }
            // The stored value uses the "True"/"False" text that LoadDisplaySettings parses back.
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting( "ShowYAxesGridLines", new LandaVik.AppLevelECTSetting(tempstr));
                chart.ShowYAxesGridLines = showYAxesGridLines;
                chart.RegenYAxesGridLines();
           
        }

        private void OnAxisGridLineColorClicked(object sender, EventArgs e)
        {
            // The dialog starts on the current colour. Because ShowDialog's result is not checked,
            // Cancel leaves that same colour, but it is still stored and the lines are still
            // rebuilt.
            ColorDialog MyDialog = new ColorDialog();
            MyDialog.Color = axisGridLineColor;

            MyDialog.ShowDialog(OscilloscopeLauncher.Program.MainForm);
            axisGridLineColor = MyDialog.Color;

            // The colour is stored as its OLE value in decimal text, the form LoadDisplaySettings
            // converts back with ColorTranslator.FromOle.
            string tempstr = Convert.ToInt32(ColorTranslator.ToOle(axisGridLineColor)).ToString();
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AxisGridLineColor", new LandaVik.AppLevelECTSetting(tempstr));
                chart.AxisGridLineColor = axisGridLineColor;
                chart.RegenXAxisGridLines();
                chart.RegenYAxesGridLines();
           
        }

        private void OnToggleYValuesInterpolated(object sender, EventArgs e)
        {
            // The other toggles below follow the same order: flip the field, store it as "True" or
            // "False", then push it to the chart.
            yValuesAreInterpolated = !yValuesAreInterpolated;
            if (yValuesAreInterpolated)
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("YValuesAreInterpolated", new LandaVik.AppLevelECTSetting(true.ToString()));
            }
            else
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("YValuesAreInterpolated", new LandaVik.AppLevelECTSetting(false.ToString()));
            }
            chart.SetYValuesAreInterpolated(yValuesAreInterpolated);
        }

        private void OnToggleCurrentValuesOnChart(object sender, EventArgs e)
        {
            // LoadDisplaySettings reads this key with a default of False, so a missing setting
            // starts it off.
            currentValuesOnChartBackground = !currentValuesOnChartBackground;
            if (currentValuesOnChartBackground)
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnChartBackground", new LandaVik.AppLevelECTSetting(true.ToString()));
            }
            else
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnChartBackground", new LandaVik.AppLevelECTSetting(false.ToString()));
            }
            chart.SetCurrentValuesOnChartBackground(currentValuesOnChartBackground);
        }

        private void ValuesOnBalloonMenu_Click(object sender, EventArgs e)
        {
            currentValuesOnBalloon = !currentValuesOnBalloon;
            if (currentValuesOnBalloon)
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnBalloon", new LandaVik.AppLevelECTSetting(true.ToString()));
            }
            else
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CurrentValuesOnBalloon", new LandaVik.AppLevelECTSetting(false.ToString()));
            }
            chart.SetCurrentValuesOnBalloon(currentValuesOnBalloon);
        }

        private void OnToggleAutoSplitPosition(object sender, EventArgs e)
        {
            // Example: when on, a click stores "False" and calls SetAutoSplitPosition(false).
            autoSplitPosition = !autoSplitPosition;
            if (autoSplitPosition)
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AutoSplitPosition", new LandaVik.AppLevelECTSetting(true.ToString()));
            }
            else
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("AutoSplitPosition", new LandaVik.AppLevelECTSetting(false.ToString()));
            }
            chart.SetAutoSplitPosition(autoSplitPosition);
        }

        private void OnToggleApplySavedChannelProperties(object sender, EventArgs e)
        {
            // The stored value is read back at the next load with a default of True.
            applySavedChannelProperties = !applySavedChannelProperties;
            if (applySavedChannelProperties)
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ApplySavedChannelProperties", new LandaVik.AppLevelECTSetting(true.ToString()));
            }
            else
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ApplySavedChannelProperties", new LandaVik.AppLevelECTSetting(false.ToString()));
            }
            chart.SetApplySavedChannelProperties(applySavedChannelProperties);
        }

        private void OnClearHistoryClicked(object sender, EventArgs e)
        {
            chart.ClearChannelHistoy();
        }

        private void OnToggleChartToolTip(object sender, EventArgs e)
        {
            // The new state comes from TTHelpMenu.Checked as it stands when the handler runs, not
            // from flipping showChartToolTip as the other toggles do. The field is then
            // overwritten to match that check.
            if (TTHelpMenu.Checked)
            {
                showChartToolTip = true;
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ChartToolTip", new LandaVik.AppLevelECTSetting(true.ToString()));
            }
            else
            {
                showChartToolTip = false;
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("ChartToolTip", new LandaVik.AppLevelECTSetting(false.ToString()));
            }
            chart.SetToolTips(showChartToolTip);
        }

       

        /// <summary>
        /// The three width handlers keep exactly one width item checked and store the width as a
        /// number. LoadDisplaySettings parses it back and accepts only 1, 3 or 5.
        /// </summary>
        private void OnCursorWidthOneClicked(object sender, EventArgs e)
        {
            CursorWidth1.Checked = true;
            CursorWidth3.Checked = false;
            CursorWidth5.Checked = false;
            cursorWidth = 1;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorwidth", new LandaVik.AppLevelECTSetting(cursorWidth));

            // RigeneraCursori gets the new width right after it is stored.
            chart.RigeneraCursori(cursorWidth);
        }

        private void OnCursorWidthThreeClicked(object sender, EventArgs e)
        {
            CursorWidth1.Checked = false;
            CursorWidth3.Checked = true;
            CursorWidth5.Checked = false;
            cursorWidth = 3;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorwidth", new LandaVik.AppLevelECTSetting(cursorWidth));

            chart.RigeneraCursori(cursorWidth);
        }

        private void OnCursorWidthFiveClicked(object sender, EventArgs e)
        {
            CursorWidth1.Checked = false;
            CursorWidth3.Checked = false;
            CursorWidth5.Checked = true;
            cursorWidth = 5;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorwidth", new LandaVik.AppLevelECTSetting(cursorWidth));

            chart.RigeneraCursori(cursorWidth);
        }



        private void OnSingleCursorClicked(object sender, EventArgs e)
        {
            SetSingleCursorMode();
        }

        /// <summary>
        /// In single-cursor mode the offset-between-two-values item is disabled. The single-cursor
        /// branch of LoadDisplaySettings does not change that item.
        /// </summary>
        private void SetSingleCursorMode()
        {
            cursor2ToolStripMenuItem.Checked = false;
            cursor1ToolStripMenuItem.Checked = true;
            chart.SetCursorsCount(1);
            offsetBetween2XValuesToolStripMenuItem.Enabled = false;
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorcount", new LandaVik.AppLevelECTSetting(1));
        }
    }
}
