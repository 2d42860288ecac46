/*
 * Handles window messages from a main-menu process, saved oscilloscope settings, export of
 * captures to files, and whether an acquisition may start. WndProc only records incoming custom
 * messages as flags and values on ProjectLibrary, and OnMessageTimerTick later reads those flags
 * on the UI thread and acts on them. SaveSettings writes the trigger, period and buffer fields
 * plus an XML channel list under "OscilloscopeConfiguration", and LoadSettings reads them back
 * only when the saved device base name matches the selected device. ExportAllRows draws each
 * history capture on the chart before writing that chart to an MDF or CSV file. The trigger,
 * period and percentage handlers all call RefreshStartButton, which checks readiness and enables
 * or disables ReloadDataButton.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ZentaRio;
using System.Xml;
using System.Diagnostics;
using System.IO;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.SuperGrid;
using LandaVik;
using IxneLor;
using ElneTix;
using GallaNor;
using System.Data;
using System.Security;

namespace EvteLio
{
    public partial class FrmMDI : Form
    {
        #region Large monitoring method
        /// <summary>
        /// Monitoring logic invoked by the UI timer.
        /// Handles pending requests from the main menu: notifications, closing,
        /// window state changes and device reload.
        /// </summary>
        private void OnMessageTimerTick(object sender, EventArgs e)
        {
            //--------------------------------------------------------------------------------
            #region -- 1- Check if any message from main menu freeboard/toolbar --
            if (ProjectLibrary.extern_pending_notify_flag == 2)
            {
                // Only the value 2 triggers a send, and WndProc stores 1 on a request, so a value
                // of 1 alone does nothing here. Setting 3 right after the send keeps later ticks
                // from sending the same notification again.
                NotifyMainMenu(1);
                ProjectLibrary.extern_pending_notify_flag = 3;
            }
            #endregion --------------------------------------------------------------
            //--------------------------------------------------------------------------------

            //--------------------------------------------------------------------------------
            #region -- 2- Check if any order to close the software is pending (click on the actif X Close Button) --
            // Close the appl. if the only open window is the MDI form.
            if ((ProjectLibrary.extern_pending_quit == true) && (System.Windows.Forms.Application.OpenForms.Count == 1))
            {
                // The timer is stopped so no further tick can start another close while this one
                // runs. If Close throws, the timer is restarted and extern_pending_quit stays
                // true, so the close is tried again on a later tick.
                messageTimer.Enabled = false;
                try
                {
                    this.Close();
                }
                catch
                {
                    //Cancel the closing process
                    messageTimer.Enabled = true;
                }
                // Returning skips the window-state and reload steps on a form that is being
                // closed.
                return;
            } // End of If close windows
            #endregion --------------------------------------------------------------
            //--------------------------------------------------------------------------------

            //--------------------------------------------------------------------------------
            #region -- 3- Check if any order to maximize/miminize window is pending --
            if ((ProjectLibrary.extern_pending_windowstate_received == true) && (isFullyLoaded == true)) // if maximize window .................
            {
                // The request flag is cleared before anything is tried, so a request that fails or
                // is ignored is not retried. When other forms are open, the request is dropped.
                ProjectLibrary.extern_pending_windowstate_received = false;
                if (System.Windows.Forms.Application.OpenForms.Count == 1)
                {
                    //-- prevent as much as possible window flickses
                    try
                    {
                        // The requested state is applied only when it crosses the minimized
                        // boundary. For example, a Maximized form receiving Normal stays
                        // Maximized, while a Minimized form receiving Maximized is restored. This
                        // avoids resizing between normal and maximized on every request.
                        if ((WindowState == FormWindowState.Minimized && (GallaNor.ProcessAndWindowModule.NumeroInWindowState((Int16)ProjectLibrary.extern_pending_windowstate_val) != FormWindowState.Minimized)) || (WindowState != FormWindowState.Minimized && (GallaNor.ProcessAndWindowModule.NumeroInWindowState((Int16)ProjectLibrary.extern_pending_windowstate_val) == FormWindowState.Minimized)))
                        {
                            WindowState = GallaNor.ProcessAndWindowModule.NumeroInWindowState((Int16)ProjectLibrary.extern_pending_windowstate_val);
                        }
                    }
                    catch { }
                }
                // Whenever a window-state request is handled, the device reload in step 4 waits
                // for a later tick, even if no state change was made.
                return;
            }
            else if ((pendingMaximize == true) && (isFullyLoaded == true)) //if maximize window ..: maximize on begin up ....................................................                                
            {
                // This is a one-shot maximize that runs only once the form has painted and no
                // external window-state request is pending on this tick.
                pendingMaximize = false;
                FormAndControlModule.MaximizeForm(Screen.FromControl(this),this);
            } // End of If ceiling value
            #endregion --------------------------------------------------------------
            //--------------------------------------------------------------------------------

            //--------------------------------------------------------------------------------
            #region -- 4- Reload device  --
            if (ProjectLibrary.extern_Pending_reload_DEVICE && !refreshTimer.Enabled)
            {
                // While refreshTimer runs, the flag stays set, so the reload happens on the first
                // tick after the timer stops. Control events are unsubscribed around repopulating
                // so that the combo changes made by PopulateComboItems and LoadDefaultState do not
                // fire handlers such as the chart-reloading SelectedIndexChanged handlers.
                ProjectLibrary.extern_Pending_reload_DEVICE = false;
                UnsubscribeControlEvents();
                PopulateComboItems();
                LoadDefaultState();
                SubscribeControlEvents();
            } // End of If reload device
            #endregion --------------------------------------------------------------
        }
        #endregion large monitoring method

        /// <summary> Sends a notification to the main menu window, if it is open. </summary>
        private void NotifyMainMenu(int notification)
        {
            try
            {
                // The main-menu window is looked up by its window name on every call. A zero
                // handle means no such window was found, and then nothing is sent. Exceptions are
                // swallowed so that a failed notification never stops the timer tick that calls
                // this.
                IntPtr mainMenuHandle = GallaNor.ProcessAndWindowModule.GetWindowHandleFromWindowName(null, "TELLARODN_MAINMENU_MSG_MANAGER");
                if (mainMenuHandle.ToInt32() != 0)
                {
                    GallaNor.MessageModule.SuperSendMessage(mainMenuHandle, LorneNex.WM_ECTDN_NOTIFY, 10, notification);
                }
            }
            catch { }
        }

        #region Channel Value Initialize Methods

        /// <summary>
        /// Restores the saved configuration parameters when the saved device base name
        /// matches the current one: base period multiplier, data percentages, trigger configuration and
        /// the enabled channel / autoscale list.
        /// </summary>
        private void LoadSettings()
        {
            // The comparison ignores case through ToUpper. When it fails, nothing is restored and
            // every control keeps its current value. With no saved base name the default "" is
            // compared, which matches only an empty DeviceList text.
            if (SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "DeviceBaseName", "").settingValue.ToUpper() == DeviceList.Text.ToUpper())
            {

                // Throughout this method, an empty saved value leaves the control's current text
                // unchanged rather than blanking it.
                String settingValue = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "DataPercentage", "").settingValue;
                this.DataPercentage.Text = String.IsNullOrEmpty(settingValue) ? this.DataPercentage.Text : settingValue;

                settingValue = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "DataPercentageAfterTrigger", "").settingValue;
                this.DataPercentageAfterTrigger.Text = String.IsNullOrEmpty(settingValue) ? this.DataPercentageAfterTrigger.Text : settingValue;

                settingValue = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "BasePeriodMultiplier", "").settingValue;
                this.BasePeriodMultiplier.Text = String.IsNullOrEmpty(settingValue) ? this.BasePeriodMultiplier.Text : settingValue;

                settingValue = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "TriggerType", "").settingValue;
                if (!String.IsNullOrEmpty(settingValue))
                {
                    // A negative saved index is clamped to 0, so a saved "-1" selects the first
                    // trigger type. Text that is not numeric makes Convert.ToInt32 throw out of
                    // LoadSettings.
                    int iValue = Convert.ToInt32(settingValue);
                    if (iValue < 0) iValue = 0;
                    TriggerType.SelectedIndex = iValue;
                }
                else
                    TriggerType.SelectedIndex = 0;

                settingValue = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "TriggerChannelName", "").settingValue;
                // The saved trigger channel is used only if it is still in the list. Otherwise the
                // first item is chosen, and an empty list leaves the text as it is.
                if (TriggerChannelNameList.Items.Contains(settingValue))
                    this.TriggerChannelNameList.Text = settingValue;
                else if (TriggerChannelNameList.Items.Count > 0)
                    this.TriggerChannelNameList.Text = TriggerChannelNameList.Items[0].ToString();

                settingValue = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "TriggerChannelValue", "").settingValue;
                this.TriggerChannelValue.Text = String.IsNullOrEmpty(settingValue) ? this.TriggerChannelValue.Text : settingValue;

                settingValue = SettingsStaticClass.ApplicationLevelSettingsObj.GetSetting("OscilloscopeConfiguration", "EnabledChannels", "").settingValue;
                // Only text shaped like SaveSettings output is parsed. The empty string that
                // SaveSettings writes when there are no channels is skipped, so the grid's enabled
                // flags stay untouched.
                if (!String.IsNullOrEmpty(settingValue) && settingValue.StartsWith("<channellist>") && settingValue.Contains("<channel>"))
                {
                    try
                    {
                        DataSet dataSet = new DataSet();
                        // ReadXml infers a "channel" table with "name" and "autoscale" columns
                        // from the repeated channel elements, which the loop below reads by name.
                        dataSet.ReadXml(XmlReader.Create(new StringReader(settingValue)));
                        foreach (DataRow row in dataSet.Tables["channel"].Rows)
                        {
                            string channelName = Convert.ToString(row["name"]);
                            // The comparison is case-insensitive because SaveSettings writes
                            // bool.ToString(), which gives "True" or "False".
                            bool autoscale = (Convert.ToString(row["autoscale"]).ToLower() == "true");
                            // Each grid row whose ChannelName matches is enabled and given the
                            // saved autoscale value. Rows not in the saved list are not disabled,
                            // so earlier enabled states stay as they were.
                            foreach (GridRow item in channelEnablingGrid.PrimaryGrid.Rows.Cast<GridRow>())
                            {
                                if (Convert.ToString(item.Cells["ChannelName"].Value) == channelName)
                                {
                                    item.Cells["EnabledChannel"].Value = true;
                                    item.Cells["AutoScale"].Value = autoscale;
                                }
                            }


                        }



                    }
                    catch (Exception ex)
                    {
                        // A parse failure is only printed. Channels already applied before the
                        // failure stay applied.
                        CommonModuleAC.SuperDebugPrint(ex.Message);
                    }
                }
            }
        }
        #endregion Channel Value Initialize Methods


        #region "Gestion des fichiers"

        #region DataSave_in_file
        //now pressed on the save in MDF file button...
        private void OnBrowseMdfClick(object sender, EventArgs e)
        {
            // The dialog opens at the last MDF directory that was chosen.
            FolderBrowserDialog saveFileDialog = new FolderBrowserDialog
            {
                SelectedPath = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("MDFDirectory", "").settingValue
            };
            if (saveFileDialog.ShowDialog(this) == DialogResult.OK)
            {
                // The directory is saved only when the user confirms. Cancelling returns before
                // any export is done.
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("MDFDirectory", new AppLevelECTSetting(saveFileDialog.SelectedPath));
            }
            else
                return;
            ExportAllRows("MDF", saveFileDialog.SelectedPath);
        }

        /// <summary>
        /// Mirrors OnBrowseMdfClick but uses the CSV directory setting and the CSV export format.
        /// </summary>
        private void OnBrowseCsvClick(object sender, EventArgs e)
        {
            FolderBrowserDialog saveFileDialog = new FolderBrowserDialog
            {
                SelectedPath = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CSVDirectory", "").settingValue
            };
            if (saveFileDialog.ShowDialog(this) == DialogResult.OK)
            {
                SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CSVDirectory", new AppLevelECTSetting(saveFileDialog.SelectedPath));
            }
            else
                return;
            ExportAllRows("CSV", saveFileDialog.SelectedPath);
        }

        //save data on file
        private void ExportAllRows(string mesuFormat, string filePath)
        {
            // Nothing is exported while refreshTimer is running, and no message is shown in that
            // case. The form is disabled during the loop so that user input cannot change the
            // chart or the selection mid-export.
            if (!refreshTimer.Enabled)
            {
                this.Enabled = false;
                // The selected history row is remembered so that its capture can be drawn again
                // afterwards. The active row is preferred, then the active cell's row, and -1
                // means nothing was selected.
                int oldSelectedRowIndex = -1;
                if (history.PrimaryGrid.ActiveRow != null)
                    oldSelectedRowIndex = history.PrimaryGrid.ActiveRow.Index;
                else if (history.PrimaryGrid.ActiveCell != null)
                    oldSelectedRowIndex = history.PrimaryGrid.ActiveCell.RowIndex;

                // Grid row i is paired with captureHistory[i], so the grid rows and the history
                // list must keep the same order and count. Each capture is drawn on the chart
                // first because the export calls write whatever the chart currently holds.
                for (int i=0; i < history.PrimaryGrid.Rows.Count; i++)
                {
                    try
                    {

                        CaptureRecord tempo_record_data = captureHistory[i];
                        RenderCaptureRecord(tempo_record_data);

                        // The file name is the saved prefix followed by the row's date/time cell
                        // text. The cast to string throws if that cell holds another type, and the
                        // catch below then skips that row.
                        string fileName = EvteLio.Properties.Settings.Default.filePrefix + (string)((GridRow)history.PrimaryGrid.Rows[i]).Cells[DateAndTimeColumn].Value;
                        switch (mesuFormat)
                        {
                            case "MDF":
                                // Slashes, dots and colons are replaced by underscores before the
                                // extension is added. For example, a cell text of "1/2 3:4.5"
                                // gives "1_2 3_4_5.MDF".
                                fileName = fileName.Replace("/", "_").Replace(".", "_").Replace(":", "_") + ".MDF";
                                string path = Path.Combine(filePath, fileName);
                                chart.ExportToMDFFile(path, true);
                                break;

                            case "CSV":
                                fileName = fileName.Replace("/", "_").Replace(".", "_").Replace(":", "_") + ".CSV";
                                string path1 = Path.Combine(filePath, fileName);

                                // The first argument passes the checked state of the date-axis
                                // menu item to the CSV export.
                                chart.ExportToCSVFile(dateAxisToolStripMenuItem.Checked, path1, true);
                                break;
                        }
                    }
                    catch (Exception Ex)
                    {
                        // A failure on one row is printed and the loop continues with the next
                        // row.
                        CommonModuleAC.SuperDebugPrint(Ex.Message);
                    }
                }

                // The previously selected capture is drawn again so the chart matches the
                // selection. With no selection, the chart keeps showing the last exported capture.
                if (oldSelectedRowIndex > -1)
                {
                    var tempo_record_data = captureHistory[oldSelectedRowIndex];
                    RenderCaptureRecord(tempo_record_data);
                } 
                this.Enabled = true;
            }
        }
        #endregion DataSave_in_file

        #region Save_and_Load_parameters_pending_file_selection


        /// <summary>
        /// Saves the configuration parameters BasePeriodMultiplier, DataPercentage, DataPercentageAfterTrigger,
        /// TriggerType, TriggerChannelName and TriggerChannelValue.
        /// Also saves all enabled channels with their autoscale flag.
        /// </summary>
        private void SaveSettings()
        //=================================
        {
            // Every value is written unconditionally from the current control text. This method
            // does not write DeviceBaseName, which LoadSettings compares before restoring.
            SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "BasePeriodMultiplier", new AppLevelECTSetting(BasePeriodMultiplier.Text));
            SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "DataPercentage", new AppLevelECTSetting(DataPercentage.Text));
            SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "DataPercentageAfterTrigger", new AppLevelECTSetting(DataPercentageAfterTrigger.Text));
            // The trigger type is stored as its index, and LoadSettings converts it back with
            // Convert.ToInt32.
            SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "TriggerType", new AppLevelECTSetting(TriggerType.SelectedIndex));
            SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "TriggerChannelName", new AppLevelECTSetting(TriggerChannelNameList.Text));
            SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "TriggerChannelValue", new AppLevelECTSetting(TriggerChannelValue.Text));
            // The channel list is built as XML text of the form
            // <channellist><channel><name>…</name><autoscale>True</autoscale></channel>…</channellist>.
            // It stays empty when the active configuration table is null or has no rows.
            String EnabledChannels = "";
            if (ProjectLibrary.ActiveConfigurationChannelTable != null)
            {
                if (ProjectLibrary.ActiveConfigurationChannelTable.Rows.Count > 0)
                {
                    EnabledChannels += "<channellist>";
                    foreach (DataRow row in ProjectLibrary.ActiveConfigurationChannelTable.Rows)
                    {
                        // Every channel of the active configuration table is written, and a
                        // channel with no autoscale entry is stored as False. Names are inserted
                        // with XML escaping.
                        string channelName = (string)row["Name"];
                        bool autoscale;
                        if (!autoScaleByChannel.TryGetValue(channelName, out autoscale))
                            autoscale = false;
                        EnabledChannels += "<channel>";
                        EnabledChannels += "<name>";
                        EnabledChannels += SecurityElement.Escape(channelName);
                        EnabledChannels += "</name>";
                        EnabledChannels += "<autoscale>";
                        EnabledChannels += autoscale.ToString();
                        EnabledChannels += "</autoscale>";
                        EnabledChannels += "</channel>";
                    }
                    EnabledChannels += "</channellist>";
                }
            }
            // The setting is written even when the list is empty, replacing any previously saved
            // channel list.
            SettingsStaticClass.ApplicationLevelSettingsObj.SetSetting("OscilloscopeConfiguration", "EnabledChannels", new AppLevelECTSetting(EnabledChannels));
        }



        #endregion Save_and_Load_parameters_pending_file_selection

        private void OnEmptyHandler(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Every edit is sanitized and saved straight to the user settings, and ExportAllRows reads
        /// the saved prefix when it builds file names.
        /// </summary>
        private void OnFilePrefixChanged(object sender, EventArgs e)
        {
            // Save the original cursor's current location.
            int SelIndex = PrefixBox.SelectionStart;
            
            // Update the Text.
            PrefixBox.Text = SanitizeFileName(PrefixBox.Text) ;

            // Reset the cursor to it's original location.
            PrefixBox.SelectionStart = SelIndex;

            // Save() persists the prefix at once, so it survives a restart without any other save
            // step.
            EvteLio.Properties.Settings.Default.filePrefix = PrefixBox.Text;
            EvteLio.Properties.Settings.Default.Save();
        }

        //sanitize
        private string SanitizeFileName(string Sender)
        {
            // Splitting on every invalid character and joining the pieces removes those
            // characters. For example, "a:b/c" becomes "abc" on Windows.
            char[] invalidFileNameChars = Path.GetInvalidFileNameChars();
            string NewString = string.Concat(Sender.Split(invalidFileNameChars));
            return NewString;
        }
        #endregion "Gestion des fichiers"

        #region ProcedureToUpdateUI

        /// <summary> Advances the circular progress indicator, wrapping back to 0 after 100. </summary>
        private void AdvanceProgress()
        {
            // The value cycles 0, 1, …, 100, 0, so one full turn takes 101 calls.
            if (downloadingProgressCircle.Value == 100) downloadingProgressCircle.Value = 0;
            else
                downloadingProgressCircle.Value = downloadingProgressCircle.Value + 1;
            // Refresh repaints at once rather than waiting for the next paint message.
            downloadingProgressCircle.Refresh();
        }
        #endregion ProcedureToUpdateUI

        #region ProcedureToAcquireData
        /// <summary> Checks that the UI settings (trigger data, period and buffer usage, acquired channels)
        /// match the device and that the device is ready to accept the acquisition command. </summary>
        private bool RefreshStartButton()
        {


            // All three UI-versus-device comparisons must pass before the recording status is
            // read. The trigger type index is cast to byte. Text that is not numeric in the period
            // or percentage boxes makes Convert.ToInt32 throw out of this method.
            if (ProjectLibrary.MyOscilloscope.UITriggerDataMatchECUTriggerData(TriggerChannelNameList.Text, (byte)TriggerType.SelectedIndex, TriggerChannelValue.Text) &&
               ProjectLibrary.MyOscilloscope.UIPeriodAndDataBufferUsageDataMatchECUPeriodAndDataBufferUsageData(Convert.ToInt32(BasePeriodMultiplier.Text), Convert.ToInt32(DataPercentage.Text), Convert.ToInt32(DataPercentageAfterTrigger.Text)) &&
               ProjectLibrary.MyOscilloscope.UIAcquiredChannelsListMatchesECUAcquiredChannelsList())
            {
                // Check That If The ECU Who Got The Acquisition Command Is Free Now
                string Value = "";
                // The device's recording status channel is read from the server into Value by
                // reference.
                ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_RecordingStatusAddress.name, ref Value);

                int IntValue = 0;
                try
                {
                    // A status that cannot be parsed leaves IntValue at 0, which counts as not
                    // ready.
                    IntValue = Convert.ToInt32(Value);
                }
                catch
                {
                }

                // The device is treated as ready only when the recording status is above 3;
                // ReloadDataButton is enabled only in that case.
                if (IntValue > 3)
                {
                    // Here, we are ready to receive the acquisition command
                    ReloadDataButton.Enabled = true;
                    return true;
                }
            }

            // Here, we are not ready to receive the acquisition command
            ReloadDataButton.Enabled = false;
            // The return value always matches the button state just set, so callers can use it
            // both to update the button and to decide whether to start a run.
            return false;
        }

        /// <summary> Starts the stopwatch and then sends the acquisition command. </summary>
        private void StartTimedRun()
        {
            // Create a new Stopw watch instance     
            elapsedTimer = new Stopwatch();

            // Start the stopwatch.  
            elapsedTimer.Start();

            // trying to send the Acquisition command to the ECU
            ulong captures = captureCount;
            // captureCount is sampled before the transfer, so a different count afterwards means
            // RunDataTransfer appended a capture. The stopwatch starts first, so its elapsed time
            // includes this transfer.
            RunDataTransfer();
            // The capture read again is drawn, as a run's capture is at the timer's next pass.
            if (captureCount != captures) RenderCaptureRecord(captureHistory[captureHistory.Count - 1]);
        }

        private void ReloadDataButton_Click(object sender, EventArgs e)
        {
            // Readiness is checked again at click time instead of trusting the button's enabled
            // state, which may be stale.
            if (RefreshStartButton()) StartTimedRun();
        }

        private void OnTriggerChanged(object sender, EventArgs e)
        {
            // Every trigger-related edit re-checks readiness, so ReloadDataButton follows the
            // current UI values.
            RefreshStartButton();
        }

        private void TriggerChannelNameList_SelectedIndexChanged(object sender, EventArgs e)
        {
            RefreshStartButton();
        }

        private void TriggerChannelValue_TextChanged(object sender, EventArgs e)
        {
            RefreshStartButton();
        }

        private void BasePeriodMultiplier_SelectedIndexChanged(object sender, EventArgs e)
        {
            ((Control)channelEnablingGrid).Enabled = false;
            // The channel grid is disabled while the chart configuration reloads, so channels
            // cannot be toggled halfway through. It is re-enabled after the readiness check.
            LoadChartConfiguration();
            RefreshStartButton();
            ((Control)channelEnablingGrid).Enabled = true;
        }

        private void DataPercentage_SelectedIndexChanged(object sender, EventArgs e)
        {
            ((Control)channelEnablingGrid).Enabled = false;
            // Same sequence as the period multiplier change: block the grid, reload the chart
            // configuration, re-check readiness, then unblock the grid.
            LoadChartConfiguration();
            RefreshStartButton();
            ((Control)channelEnablingGrid).Enabled = true;
        }

        private void DataPercentageAfterTrigger_SelectedIndexChanged(object sender, EventArgs e)
        {
            ((Control)channelEnablingGrid).Enabled = false;
            // Same sequence again for the post-trigger percentage.
            LoadChartConfiguration();
            RefreshStartButton();
            ((Control)channelEnablingGrid).Enabled = true;
        }
        #endregion ProcedureToAcquireData

        #region event


        /// <summary> Receive notifications from external applications (mainly related to the mainmenu toolbar)
        /// by monitoring the Windows messages they send. </summary>
        protected override void WndProc(ref Message m)
        {
            //request for information received from external soft
            if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_NOTIFY_REQUEST())
            {
                // WndProc only records flags and values. All actions happen later in
                // OnMessageTimerTick, outside message handling. The language message falls through
                // with nothing recorded.
                ProjectLibrary.extern_pending_notify_flag = 1;
            }
            //language changed order from mainmenu: nothing to do
            else if (m.Msg != StaticWindowsMessageClass.WM_ECTDN_LANGUAGE())
            {
                //Close to this button
                if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_CLOSE())
                {
                    // The quit takes effect only once this form is the last open form, as checked
                    // on each timer tick.
                    ProjectLibrary.extern_pending_quit = true;
                }
                //Get window origin (normal, full screen, maximized etc..
                else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_WINDOWSTATE())
                {
                    // The flag is set even if reading the value below fails, and in that case the
                    // timer applies the previously stored value.
                    ProjectLibrary.extern_pending_windowstate_received = true;
                    try
                    {
                        // On a 64-bit process, ToInt32 throws OverflowException when WParam does
                        // not fit in an int, and the catch then logs the raw value.
                        ProjectLibrary.extern_pending_windowstate_val = m.WParam.ToInt32();
                    }
                    catch (Exception ex)
                    {
                        GallaNor.MessageModule.SendDebugMessage(10, "Error while trying to get window state value : " + ex.Message + " " + m.WParam.ToString());
                    }
                }
                //Get window ceiling
                else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_CEILING())
                {
                    // The ceiling and the four alignment messages each follow the same pattern:
                    // set a pending flag, then store WParam as an int, logging the raw value if
                    // the conversion fails.
                    ProjectLibrary.extern_pending_Ceiling_received = true;
                    try
                    {
                        ProjectLibrary.extern_Pending_Ceiling_value = m.WParam.ToInt32();
                    }
                    catch (Exception ex)
                    {
                        GallaNor.MessageModule.SendDebugMessage(10, "Error while trying to get ceiling value : " + ex.Message + " " + m.WParam.ToString());
                    }
                }
                //Get alignments
                else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_ALIGN_TOP())
                {
                    ProjectLibrary.extern_Pending_Top_alignment = true;
                    try
                    {
                        ProjectLibrary.extern_Pending_Top_value = m.WParam.ToInt32();
                    }
                    catch (Exception ex)
                    {
                        GallaNor.MessageModule.SendDebugMessage(10, "Error while trying to get top value : " + ex.Message + " " + m.WParam.ToString());
                    }
                }
                else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_ALIGN_LEFT())
                {
                    ProjectLibrary.extern_Pending_Left_alignment = true;
                    try
                    {
                        ProjectLibrary.extern_Pending_Left_value = m.WParam.ToInt32();
                    }
                    catch (Exception ex)
                    {
                        GallaNor.MessageModule.SendDebugMessage(10, "Error while trying to get left value : " + ex.Message + " " + m.WParam.ToString());
                    }
                }
                else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_ALIGN_HEIGHT())
                {
                    ProjectLibrary.extern_Pending_Height_alignment = true;
                    try
                    {
                        ProjectLibrary.extern_Pending_Height_value = m.WParam.ToInt32();
                    }
                    catch (Exception ex)
                    {
                        GallaNor.MessageModule.SendDebugMessage(10, "Error while trying to get height value : " + ex.Message + " " + m.WParam.ToString());
                    }
                }
                else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_ALIGN_WIDTH())
                {
                    ProjectLibrary.extern_Pending_Width_alignment = true;
                    try
                    {
                        ProjectLibrary.extern_Pending_Width_value = m.WParam.ToInt32();
                    }
                    catch (Exception ex)
                    {
                        GallaNor.MessageModule.SendDebugMessage(10, "Error while trying to get width value : " + ex.Message + " " + m.WParam.ToString());
                    }
                }
                //Reload device 
                else if (m.Msg == StaticWindowsMessageClass.WM_ECTDN_RELOAD_DEVICE())
                {
                    // This is picked up by step 4 of OnMessageTimerTick once refreshTimer is
                    // stopped.
                    ProjectLibrary.extern_Pending_reload_DEVICE = true;
                }
            }
            // Every message, including the custom ones handled above, is still passed to the base
            // form for default processing.
            base.WndProc(ref m);
        }

        /// <summary> Set bool value to main form is fully loaded and it can receive messages (such as maximize window). </summary>
        private void OnFirstPaint(object sender, PaintEventArgs e)
        {
            //indique que la fenetre s'est bien affichée
            isFullyLoaded = true;

        }
        #endregion event

        protected override void Dispose(bool disposing)
        {
            // Only managed components are disposed, and only when called through Dispose rather
            // than from a finalizer.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
