/*
 * Runs the oscilloscope capture loop for the MDI form and handles its menu and keyboard commands.
 * A background worker sends the start command and polls the device's recording status, while a UI
 * timer drives a small state machine (Idle, Running, GracefulEnding). When a run finishes
 * normally, the captured byte block is read from the ECT server, reordered around the trigger
 * index, scaled per channel, stored in a history capped at 50 records and drawn on the chart. The
 * history grid and captureHistory are kept index-aligned so that selecting or opening a row shows
 * the matching record.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.SuperGrid;
using DevComponents.DotNetBar.SuperGrid.Style;
using ElneTix;
using ZentaRio;
using ECTDbClassLibrary;
using GallaNor;
using LandaVik;
using ECTServer;
using LightningChartLib.WinForms.Charting;

namespace EvteLio
{
    public partial class FrmMDI : Form
    {
        void OnTwoCursorsMenuClick(object sender, EventArgs e)
        {
            SetTwoCursorMode();
        }

        /// <summary>
        /// Switches the menu checks, the chart and the offset menu item to two cursors together,
        /// and stores the count so the choice persists as the "Cursorcount" application setting.
        /// </summary>
        void SetTwoCursorMode()
        {
            cursor1ToolStripMenuItem.Checked = false;
            cursor2ToolStripMenuItem.Checked = true;
            chart.SetCursorsCount(2);
            offsetBetween2XValuesToolStripMenuItem.Enabled = true;

            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Cursorcount", new AppLevelECTSetting(2));
        }

        void OnPrintMenuClick(object sender, EventArgs e)
        {
            chart.PrintChart();
        }

        void OnExportMdfClick(object sender, EventArgs e)
        {
            chart.ExportToMDFFile("", false);
        }

        void OnExportCsvClick(object sender, EventArgs e)
        {
            chart.ExportToCSVFile(dateAxisToolStripMenuItem.Checked, "", false);
        }

        void OnExportImageClick(object sender, EventArgs e)
        {
            chart.ExportImage();
        }

        /// <summary>
        /// Almost every shortcut needs Control. F3 alone starts the chart's text search. Digits 1
        /// to 5 from the top row or the numeric keypad move the selected channels to that segment.
        /// </summary>
        void HandleShortcutKeys(object sender, KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.O:
                    // Passes true when the chart has two sides, so both sides are reset.
                    if (e.Control)
                        chart.ResetFullView(chart.GetSideCount() == 2);
                    break;
                case Keys.P:
                    if (e.Control)
                        UndoLastZoom();
                    break;
                case Keys.R:
                    if (e.Control)
                    {
                        // Ctrl+R toggles between one and two cursors. Any other cursor count is
                        // left as it is.
                        if (chart.GetCursorsCount() == 1)
                        {
                            SetTwoCursorMode();
                        }
                        else if (chart.GetCursorsCount() == 2)
                        {
                            SetSingleCursorMode();
                        }
                    }
                    break;
                case Keys.V:
                    if (e.Control)
                        chart.ChangeVisibilityOfSelectedChannels();
                    break;
                case Keys.D1:
                case Keys.NumPad1:
                    if (e.Control)
                        chart.MoveSelectedChannelsToSegment(1);
                    break;
                case Keys.D2:
                case Keys.NumPad2:
                    if (e.Control)
                        chart.MoveSelectedChannelsToSegment(2);
                    break;
                case Keys.D3:
                case Keys.NumPad3:
                    if (e.Control)
                        chart.MoveSelectedChannelsToSegment(3);
                    break;
                case Keys.D4:
                case Keys.NumPad4:
                    if (e.Control)
                        chart.MoveSelectedChannelsToSegment(4);
                    break;
                case Keys.D5:
                case Keys.NumPad5:
                    if (e.Control)
                        chart.MoveSelectedChannelsToSegment(5);
                    break;
                case Keys.F3:
                    chart.CercaTesto();
                    break;
            }
        }

        #region buffer reading

        /// <summary>
        /// Runs on the worker thread. It sends the start command once, then keeps polling until
        /// cancellation is requested or the status reaches 4 or more.
        /// </summary>
        void PollAcquisitionStatus(object sender, DoWorkEventArgs e)
        {
            ProjectLibrary.MyOscilloscope.SendStartCommand();
            while (!acquisitionWorker.CancellationPending)
            {
                string rs = "";
                // The status comes back as a string. If it does not parse, i stays 0, so the loop
                // keeps polling instead of ending.
                ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_RecordingStatusAddress.name, ref rs);
                int i = 0;
                try
                {
                    i = Convert.ToInt32(rs);
                }
                catch { }
                if (i >= 4) break;

                // Invoke blocks until the UI thread has run the refresh callback, so each poll
                // waits for one UI update.
                Invoke(refreshCallback);
            }
            // When the loop ends because the status reached 4 or more, the mode stays Running.
            // That is what makes OnAcquisitionCompleted start the data transfer.
            if (acquisitionWorker.CancellationPending)
            {
                acquisitionMode = AcquisitionMode.GracefulEnding;
            }
        }

        /// <summary>
        /// Runs on the UI thread when the worker ends. A run that ended with an error or was
        /// cancelled transfers no data; only a run still marked Running is read and then returned
        /// to Idle.
        /// </summary>
        void OnAcquisitionCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Error != null)
            {
                CommonModuleAC.SuperDebugPrint(e.Error.Message);
                acquisitionMode = AcquisitionMode.GracefulEnding;
                return;
            }
            if (acquisitionMode == AcquisitionMode.Running)
            {
                RunDataTransfer();
                acquisitionMode = AcquisitionMode.Idle;
            }
        }

        /// <summary>
        /// Each tick first handles a pending stop request: while isAcquiring is set, a busy worker
        /// is asked to cancel (it then sets GracefulEnding itself), and otherwise the mode goes
        /// straight to GracefulEnding.
        /// </summary>
        void refreshTimer_Tick(object sender, EventArgs e)
        {
            if (isAcquiring)
            {
                if (acquisitionWorker != null)
                {
                    if (acquisitionWorker.IsBusy)
                    {
                        acquisitionWorker.CancelAsync();
                    }
                    else
                    {
                        acquisitionMode = AcquisitionMode.GracefulEnding;
                    }
                }
                else
                {
                    acquisitionMode = AcquisitionMode.GracefulEnding;
                }
            }
            switch (acquisitionMode)
            {
                case AcquisitionMode.Idle:
                    // The last capture is drawn before the worker starts: drawing reads the ECU
                    // (RefreshStartButton), and ECT's requests must not overlap (one channel slot).
                    if (captureHistory.Count > 0)
                        RenderCaptureRecord(captureHistory[captureHistory.Count - 1]);
                    // With autoRestart set, only the first pass (runsStarted == 0) starts a run,
                    // and any later pass ends the acquisition. Without autoRestart, every Idle
                    // pass starts another run.
                    if (!autoRestart || runsStarted == 0)
                    {
                        runsStarted++;
                        acquisitionMode = AcquisitionMode.Running;
                        // Mode is set to Running before the worker starts, so
                        // OnAcquisitionCompleted sees Running when the run ends normally.
                        // Reload stays off while the run goes on (the drawing enabled it on the capture's status).
                        ReloadDataButton.Enabled = false;
                        acquisitionWorker.RunWorkerAsync();
                    }
                    else
                    {
                        acquisitionMode = AcquisitionMode.GracefulEnding;
                    }
                    break;
                case AcquisitionMode.GracefulEnding:
                    EndAcquisitionUi();
                    break;
            }
        }

        /// <summary>
        /// Prepares the form for a new acquisition. It clears the history list and grid together,
        /// locks every setting that shapes the capture, and resets the counters. The timer is
        /// enabled last, so its first tick sees this state.
        /// </summary>
        void BeginAcquisitionUi()
        {
            captureHistory = new List<CaptureRecord>();
            history.PrimaryGrid.Rows.Clear();
            ExportItem.Enabled = false;
            channelEnablingGrid.Enabled = false;

            DeviceList.Enabled = false;
            RefreshButton.Enabled = false;
            BasePeriodMultiplier.Enabled = false;
            DataPercentage.Enabled = false;
            DataPercentageAfterTrigger.Enabled = false;
            TriggerType.Enabled = false;
            TriggerChannelNameList.Enabled = false;
            TriggerChannelValue.Enabled = false;

            labelCounter.Text = "0";
            labelPeriod.Text = "0s";

            captureCount = 0;

            labelCounter.Visible = true;
            labelPeriod.Visible = true;
            downloadingProgressCircle.Visible = true;
            downloadingProgressCircle.Refresh();
            activationBar.RecalcLayout();
            activationBar.Refresh();

            // The stopwatch measures the gap between captures. The first period shown is the time
            // from this start to the first capture.
            elapsedTimer = new System.Diagnostics.Stopwatch();
            elapsedTimer.Start();
            refreshTimer.Enabled = true;
        }

        /// <summary>
        /// Undoes BeginAcquisitionUi. It stops the timer, unlocks the settings, restores the Start
        /// symbol and text, redraws the last capture and sends the reset command to the
        /// oscilloscope.
        /// </summary>
        void EndAcquisitionUi()
        {
            labelCounter.Visible = false;
            labelPeriod.Visible = false;

            captureCount = 0;

            downloadingProgressCircle.Visible = false;
            downloadingProgressCircle.Refresh();
            activationBar.RecalcLayout();
            activationBar.Refresh();

            elapsedTimer.Stop();
            refreshTimer.Enabled = false;

            channelEnablingGrid.Enabled = true;

            DeviceList.Enabled = true;
            RefreshButton.Enabled = true;
            BasePeriodMultiplier.Enabled = true;
            DataPercentage.Enabled = true;
            DataPercentageAfterTrigger.Enabled = true;
            TriggerType.Enabled = true;
            TriggerChannelNameList.Enabled = true;
            TriggerChannelValue.Enabled = true;

            StartStopButton.Symbol = "\uF04B";
            StartStopButton.Text = "Start";

            // Idle and isAcquiring = false must both be set here, otherwise the next toggle click
            // would go through the stop branch again.
            acquisitionMode = AcquisitionMode.Idle;

            isAcquiring = false;

            if (captureHistory.Count > 0)
                RenderCaptureRecord(captureHistory[captureHistory.Count - 1]);

            ProjectLibrary.MyOscilloscope.SendResetCommand();

            UpdateChartStatus();

            // Both run buttons become usable only when between 1 and MaximumChannelCount channels
            // are selected.
            SingleRunButton.Enabled = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count > 0
                                && ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count <= ProjectLibrary.MyOscilloscope.MaximumChannelCount;
            StartStopButton.Enabled = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count > 0
                                && ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count <= ProjectLibrary.MyOscilloscope.MaximumChannelCount;
        }

        /// <summary>
        /// isRecording stays true only while the block is read. The progress circle is zeroed
        /// before and after the read.
        /// </summary>
        void RunDataTransfer()
        {
            isRecording = true;
            downloadingProgressCircle.Value = 0;
            downloadingProgressCircle.Refresh();

            ReadCapturedBlock();

            downloadingProgressCircle.Value = 0;
            downloadingProgressCircle.Refresh();
            isRecording = false;
        }

        /// <summary>
        /// Reads one capture from the device in three steps: the record count, the raw block, then
        /// the trigger index. Any read that cannot be parsed, comes back short or is out of range
        /// ends the method without adding a record.
        /// </summary>
        void ReadCapturedBlock()
        {
            // The timestamp is taken when the transfer starts, so it is the time of the download,
            // not a time reported by the device.
            DateTime triggerDateTime = DateTime.Now;
            string rs = "";

            ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_RecordCountAddress.name, ref rs);
            int numberOfBuffers;
            try
            {
                numberOfBuffers = Convert.ToInt32(rs);
            }
            catch
            {
                return;
            }

            if (numberOfBuffers == 0) return;
            // Each record holds 4 bytes per selected channel. For example, 100 records with 3
            // channels gives 1200 bytes.
            uint bufferLength = (uint)(numberOfBuffers * (4 * ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count));
            byte[] bufferData = new byte[0];
            Array.Resize(ref bufferData, (int)bufferLength);
            // The array is passed by ref, so the call may replace it. That is why the length is
            // checked again afterwards.
            ProjectLibrary.ectserver.ReadMemoryArea(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_DataAddress.name, bufferLength, ref bufferData);
            if (bufferData.Length < bufferLength)
            {
                return;
            }

            ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_RecordIndexAddress.name, ref rs);
            int triggerPositionInBufferCount;
            try
            {
                triggerPositionInBufferCount = Convert.ToInt32(rs);
            }
            catch
            {
                return;
            }
            // The trigger index must point inside the block; an index at or past the record count
            // drops the capture.
            if (triggerPositionInBufferCount >= numberOfBuffers) return;

            ProcessCapturedBlock(triggerDateTime, numberOfBuffers, triggerPositionInBufferCount, bufferData);
        }

        /// <summary>
        /// Turns the raw block into a CaptureRecord with one buffer per selected channel, then
        /// appends it to the history and updates the counters.
        /// </summary>
        void ProcessCapturedBlock(DateTime triggerDateTime, int numberOfBuffers, int triggerPositionInBufferCount, byte[] bufferData)
        {
            bool conversionError = false;
            // The base period (basePeriodValue, in microseconds) is multiplied by the multiplier to give seconds
            // per sample. For example, a base period of 2 with a multiplier of 10 gives 20e-6 s, so
            // samplingRate is 50000.
            double timeStep = basePeriodValue * StringModule.ValVirgoleDouble(BasePeriodMultiplier.Text, ref conversionError) / 1e+06;
            double samplingRate = 1d / timeStep;
            bool lsbMsb = ProjectLibrary.ectserver.GetLSBMSB(ProjectLibrary.MyOscilloscope.DeviceFullName);
            CaptureRecord record = new CaptureRecord(ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count, numberOfBuffers);
            // The block is laid out row by row: record k starts at k * rowSize, and channel i sits
            // 4 bytes further per channel. With 3 channels, channel 1 of record 2 starts at byte 2
            // * 12 + 4 = 28.
            int rowSize = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count * 4;

            for (int i = 0; i < ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count; i++)
            {
                string chartChannelName = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList[i];
                // Single quotes in the name are doubled so the DataTable filter expression stays
                // valid. A channel that does not match exactly one row is skipped, and its buffer
                // is not filled by this loop.
                DataRow[] channelRows = ProjectLibrary.ActiveConfigurationChannelTable.Select("Name = '" + chartChannelName.Replace("'", "''") + "'");
                if (channelRows.Length == 1)
                {
                    double g1 = Convert.ToDouble(channelRows[0]["G1"], CultureInfo.InvariantCulture);
                    double o1 = Convert.ToDouble(channelRows[0]["O1"], CultureInfo.InvariantCulture);
                    double g2 = Convert.ToDouble(channelRows[0]["G2"], CultureInfo.InvariantCulture);
                    double o2 = Convert.ToDouble(channelRows[0]["O2"], CultureInfo.InvariantCulture);
                    double g3 = Convert.ToDouble(channelRows[0]["G3"], CultureInfo.InvariantCulture);
                    double o3 = Convert.ToDouble(channelRows[0]["O3"], CultureInfo.InvariantCulture);
                    // The three gain/offset pairs from the channel's row feed the converter that
                    // turns raw values into scaled ones.
                    ScaleConverter scaleConverter = new ScaleConverter(g1, o1, g2, o2, g3, o3, 1, 0, 0, 0, 0);
                    int channelSize = Convert.ToInt32(channelRows[0]["Size"]);
                    bool signed = Convert.ToBoolean(channelRows[0]["Signed"]);
                    bool isFloating = Convert.ToBoolean(channelRows[0]["IsFloat"]);
                    // The starting values make the first sample set both limits. numberOfBuffers
                    // is at least 1 here, so at least one sample is read.
                    double minimum = double.MaxValue;
                    double maximum = double.MinValue;

                    // The device buffer is circular. Records from the trigger index to the end
                    // come first, then records from 0 up to the trigger index. For example, with 5
                    // records and trigger 2, the order is 2, 3, 4, 0, 1.
                    int sampleIndex = 0;
                    for (int k = triggerPositionInBufferCount; k < numberOfBuffers; k++)
                    {
                        // Values receives the sample time in seconds and Times receives the
                        // decoded value. RenderCaptureRecord reads them the same way, as X and Y.
                        record.Buffers[i].Values[sampleIndex] = sampleIndex * timeStep;
                        double value = DecodeSample(bufferData, channelSize, k * rowSize + i * 4, lsbMsb, signed, isFloating, scaleConverter);
                        record.Buffers[i].Times[sampleIndex] = value;
                        UpdateMinMax(value, ref minimum, ref maximum);
                        sampleIndex++;
                    }
                    // This equals where the first loop stopped. In the example above, 5 - 2 = 3,
                    // so records 0 and 1 become samples 3 and 4.
                    sampleIndex = numberOfBuffers - triggerPositionInBufferCount;
                    for (int k = 0; k < triggerPositionInBufferCount; k++)
                    {
                        record.Buffers[i].Values[sampleIndex] = sampleIndex * timeStep;
                        double value = DecodeSample(bufferData, channelSize, k * rowSize + i * 4, lsbMsb, signed, isFloating, scaleConverter);
                        record.Buffers[i].Times[sampleIndex] = value;
                        UpdateMinMax(value, ref minimum, ref maximum);
                        sampleIndex++;
                    }
                    // Scale stores the channel minimum and Offset the maximum. RenderCaptureRecord
                    // passes them to the chart as minimum and maximum values.
                    record.Buffers[i].Scale = minimum;
                    record.Buffers[i].Offset = maximum;
                }
            }

            // StartTime carries the sampling rate, and TimeStep carries the capture's duration.
            // For example, 1000 samples at 20 µs gives 999 * 20e-6 = 0.01998 s.
            record.StartTime = samplingRate;
            record.TimeStep = (numberOfBuffers - 1) * timeStep;

            // The history keeps at most 50 captures. The oldest is dropped from both the list and
            // the grid, so grid row n still matches captureHistory[n].
            if (captureHistory.Count == 50)
            {
                captureHistory.RemoveAt(0);
                history.PrimaryGrid.Rows.RemoveAt(0);
            }
            captureHistory.Add(record);

            if (!labelCounter.Visible)
                labelCounter.Visible = true;
            if (!labelPeriod.Visible)
                labelPeriod.Visible = true;

            // captureCount keeps rising after trimming, so the Index column can differ from the
            // row position. After 51 captures, row 0 shows Index 2.
            captureCount++;
            labelCounter.Text = " | " + captureCount.ToString();

            GridRow row = history.PrimaryGrid.NewRow();
            row["Index"].Value = captureCount;
            row["DateAndTime"].Value = triggerDateTime.ToString("yyyy/MM/dd HH:mm:ss.fff");
            history.PrimaryGrid.Rows.Add(row);
            ExportItem.Enabled = history.PrimaryGrid.Rows.Count > 0;

            // The stopwatch is restarted here, so labelPeriod shows the time since the previous
            // capture.
            elapsedTimer.Stop();
            double elapsedMilliseconds = elapsedTimer.ElapsedMilliseconds;
            labelPeriod.Text = " | " + (elapsedMilliseconds / 1000d).ToString("0.000") + "s";
            elapsedTimer.Reset();
            elapsedTimer.Start();
        }

        #endregion buffer reading

        /// <summary>
        /// Loads every selected channel of a record into the chart between SuperPreSeriesChange and
        /// SuperPostSeriesChange. The X limits and both cursor positions are saved first, so the
        /// view can be kept if the new capture spans the same range.
        /// </summary>
        private void RenderCaptureRecord(CaptureRecord bufferLists)
        {
            double ySxMinALC = 0;
            double ySxMaxALC = 0;
            chart.GeSideCalculatedXLimits(CommonEnums.SIDE.MAIN, ref ySxMinALC, ref ySxMaxALC);

            double cSX = chart.GetCursorOnViewX(0);
            double cDX = chart.GetCursorOnViewX(1);

            chart.SuperPreSeriesChange(true);

            for (int i = 0; i < ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Count; i++)
            {
                string chartChannelName = ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList[i];
                string chartChannelGUID;
                // A channel missing from the dictionary leaves the GUID null. The method does not
                // check for that.
                ProjectLibrary.MyOscilloscope.chartChannelsGUIDFormFactoryNameDictionary.TryGetValue(chartChannelName, out chartChannelGUID);

                SeriesPoint[] streamingDataForSeriesCPoints = new SeriesPoint[bufferLists.ColumnCount];
                double[] streamingDataForSeriesCPointsX = new double[bufferLists.ColumnCount];
                double[] streamingDataForSeriesCPointsY = new double[bufferLists.ColumnCount];

                // Each point is written both into the SeriesPoint array and into separate X/Y
                // arrays, because the memory channel and the drawn series are filled through
                // different calls.
                for (int k = 0; k < bufferLists.ColumnCount; k++)
                {
                    streamingDataForSeriesCPoints[k].X = bufferLists.Buffers[i].Values[k];
                    streamingDataForSeriesCPointsX[k] = bufferLists.Buffers[i].Values[k];
                    streamingDataForSeriesCPoints[k].Y = bufferLists.Buffers[i].Times[k];
                    streamingDataForSeriesCPointsY[k] = bufferLists.Buffers[i].Times[k];
                }

                chart.SeriesData.SetMinimumValue(chartChannelGUID, bufferLists.Buffers[i].Scale);
                chart.SeriesData.SetMaximumValue(chartChannelGUID, bufferLists.Buffers[i].Offset);

                // One sampling rate is known per capture, so it is used as the average, minimum
                // and maximum.
                chart.SeriesData.SetAverageSamplingRate(chartChannelGUID, bufferLists.StartTime);
                chart.SeriesData.SetMinimumSamplingRate(chartChannelGUID, bufferLists.StartTime);
                chart.SeriesData.SetMaximumSamplingRate(chartChannelGUID, bufferLists.StartTime);

                chart.SetSeriesPointToMemoryChannel(chartChannelGUID, streamingDataForSeriesCPointsX, streamingDataForSeriesCPointsY);

                chart.SetSeriesPoint2(chartChannelGUID, streamingDataForSeriesCPoints);

                bool appoBool;
                // A channel without an entry reads as false, so auto min/max is applied only to
                // channels explicitly marked.
                autoScaleByChannel.TryGetValue(chartChannelName, out appoBool);

                if (appoBool)
                {
                    chart.AutoMinMaxGuids(chartChannelGUID, true);
                }

                chart.SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
            }

            chart.RicalcoloLimitiX(CommonEnums.SIDE.MAIN);
            double ySxMin = 0;
            double ySxMax = bufferLists.TimeStep;
            chart.Duration[0] = ySxMax;
            // Duration is set from the record's span. The call then overwrites ySxMin and ySxMax
            // with the limits the chart actually computed.
            chart.GeSideCalculatedXLimits(CommonEnums.SIDE.MAIN, ref ySxMin, ref ySxMax);

            //tolleranza = 0.000001 secondi (1 uSec ovvero 5 campioni su una forma d'onda campionata a 5 MSamples/Sec ovvero un campione ogni 0.2 uSec)
            if (!MathModule.UguaglianzaTollerante(ySxMin, ySxMinALC, 1e-06) ||
                !MathModule.UguaglianzaTollerante(ySxMax, ySxMaxALC, 1e-06))
            {
                // The X range changed, so the view is reset and the cursors are moved to the
                // middle of the axis.
                chart.ResetFullView(false);
                chart.RecalcActiveChannelCount();
                chart.UpdateSeriesDataGrid(false);

                chart.RisistemazioneAssiY();
                chart.RicalcoloLimitiX(CommonEnums.SIDE.MAIN);
                chart.RisistemazioneCursoriAlCentroDellAsseX(CommonEnums.SIDE.MAIN);
            }
            else
            {
                chart.RecalcActiveChannelCount();
                chart.UpdateSeriesDataGrid(false);

                chart.RisistemazioneAssiY();

                // The range is unchanged, so the cursors return to the X positions saved before
                // loading.
                chart.AdjustCursorPositionOnActuallyUsedX(0, cSX, true);
                chart.AdjustCursorPositionOnActuallyUsedX(1, cDX, true);
            }

            chart.FixYAxesPositionMainChart_WithoutMainChartUpdate();
            chart.SuperPostSeriesChange();
            chart.RegenChartSeriesAndAxesVisibility_WithChartUpdate();

            // RefreshStartButton reads the ECU, so this method must not run while the worker is
            // polling, as the Idle branch of the timer notes.
            RefreshStartButton();
        }

        /// <summary>
        /// Copies channelPaddedSize bytes at offset and reverses them when the device is not LSB
        /// first, then converts them. Floats use 4 bytes; integers use 1, 2 or 4. Any other size
        /// that is not a float returns 0.
        /// </summary>
        private double DecodeSample(byte[] singleChannelsBytes, int channelPaddedSize, int offset, bool LsbMsb, bool signed, bool isFloating, ScaleConverter scaleConverter)
        {
            double valYdouble = 0;

            byte[] valbytes = new byte[channelPaddedSize];
            Array.Copy(singleChannelsBytes, offset, valbytes, 0, channelPaddedSize);

            if (!LsbMsb)
            {
                Array.Reverse(valbytes);
            }

            if (isFloating)
            {
                float Valf = BitConverter.ToSingle(valbytes, 0);
                valYdouble = scaleConverter.IngOrigToScaledIng_X_Single(Valf);
            }
            else if (channelPaddedSize == sizeof(byte))
            {
                byte Valu8 = valbytes[0];
                valYdouble = scaleConverter.BintoingDouble_X(Valu8, sizeof(byte), signed);
            }
            else if (channelPaddedSize == sizeof(ushort))
            {
                ushort Valu16 = BitConverter.ToUInt16(valbytes, 0);
                valYdouble = scaleConverter.BintoingDouble_X(Valu16, sizeof(ushort), signed);
            }
            else if (channelPaddedSize == sizeof(uint))
            {
                uint Valu32 = BitConverter.ToUInt32(valbytes, 0);
                valYdouble = scaleConverter.BintoingDouble_X(Valu32, sizeof(uint), signed);
            }

            return valYdouble;
        }

        /// <summary>
        /// Both comparisons are checked, so a single value can set the minimum and the maximum at
        /// once.
        /// </summary>
        private void UpdateMinMax(double value, ref double minimum, ref double maximum)
        {
            if (value < minimum)
                minimum = value;
            if (value > maximum)
                maximum = value;
        }

        private void DeviceList_Click(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// DeviceList is disabled during an acquisition, so this ignores refresh clicks while a
        /// capture is running.
        /// </summary>
        private void RefreshButton_Click(object sender, EventArgs e)
        {
            if (!DeviceList.Enabled) return;
            ChooseDevice();
        }

        private void OnAboutClick(object sender, EventArgs e)
        {
            ProjectLibrary.AboutCode(this.GetType().Assembly);
        }

        /// <summary>
        /// Shows the clicked capture only while the timer is off, so it cannot interfere with a
        /// running acquisition. The row comes from the active row or the active cell, and it must
        /// be valid in both the grid and the list. Any rendering exception is swallowed.
        /// </summary>
        void OnHistorySelectionChanged(object sender, GridEventArgs e)
        {
            if (!refreshTimer.Enabled)
            {
                int rowClicked = -1;
                if (history.PrimaryGrid.ActiveRow != null)
                {
                    rowClicked = history.PrimaryGrid.ActiveRow.Index;
                }
                else if (history.PrimaryGrid.ActiveCell != null)
                {
                    rowClicked = history.PrimaryGrid.ActiveCell.RowIndex;
                }

                if (rowClicked <= -1 || rowClicked >= history.PrimaryGrid.Rows.Count || rowClicked >= captureHistory.Count) return;

                try
                {
                    CaptureRecord appo_bufferLists = captureHistory[rowClicked];
                    RenderCaptureRecord(appo_bufferLists);
                }
                catch
                {
                    return;
                }
            }
        }

        void OnEmptyWorkerStart(object sender, DoWorkEventArgs e)
        {
        }

        /// <summary>
        /// Sets up a single capture and sends the settings. Start/Stop stays disabled while the
        /// refresh timer is running.
        /// </summary>
        private void SingleRunButton_Click(object sender, EventArgs e)
        {
            // Resetting runsStarted and setting autoRestart means only one run is started by the
            // next Idle pass of the toggle.
            runsStarted = 0;
            autoRestart = true;
            SendAcquisitionSettings();

            StartStopButton.Enabled = !refreshTimer.Enabled;
        }

        /// <summary>
        /// Exports what the chart currently shows to an MDF file in the temp folder and opens it in
        /// the charting tool. The file name is the row's date-and-time text with slashes, dots and
        /// colons turned into underscores, plus ".MDF". Export or launch errors are only printed.
        /// </summary>
        void OpenSelectedCapture()
        {
            if (refreshTimer.Enabled) return;

            int rowClicked = -1;
            if (history.PrimaryGrid.ActiveRow != null)
            {
                rowClicked = history.PrimaryGrid.ActiveRow.Index;
            }
            else if (history.PrimaryGrid.ActiveCell != null)
            {
                rowClicked = history.PrimaryGrid.ActiveCell.RowIndex;
            }

            if (rowClicked <= -1 || rowClicked >= history.PrimaryGrid.Rows.Count || rowClicked >= captureHistory.Count) return;

            try
            {
                string choosenFileName = (string)((GridRow)history.PrimaryGrid.Rows[rowClicked]).Cells[DateAndTimeColumn].Value;
                choosenFileName = choosenFileName.Replace("/", "_").Replace(".", "_").Replace(":", "_") + ".MDF";
                string aviFileName = Path.Combine(Path.GetTempPath(), choosenFileName);

                chart.ExportToMDFFile(aviFileName, true);

                OpenInChartingTool(aviFileName);
            }
            catch (Exception e)
            {
                CommonModuleAC.SuperDebugPrint(e.Message);
            }
        }

        private void OnHistoryDoubleClick(object sender, GridCellDoubleClickEventArgs e)
        {
            OpenSelectedCapture();
        }

        /// <summary>
        /// Any key pressed in the history grid opens the selected capture, not just Enter.
        /// </summary>
        void OnHistoryKeyDown(object sender, KeyEventArgs e)
        {
            OpenSelectedCapture();
        }

        /// <summary>
        /// Starts ECTChartingTool.exe from the installation's Bin folder only if that file exists.
        /// The path is quoted because the generated file name contains a space.
        /// </summary>
        private void OpenInChartingTool(string choosenFileName)
        {
            if (File.Exists(Path.Combine(Folders.GET_Directory_Installation_ECT("Bin"), "ECTChartingTool.exe")))
            {
                GallaNor.ProcessAndWindowModule.ExecProcess(Path.Combine(Folders.GET_Directory_Installation_ECT("Bin"), "ECTChartingTool.exe"), "\"" + choosenFileName + "\"", false);
            }
        }
    }
}
