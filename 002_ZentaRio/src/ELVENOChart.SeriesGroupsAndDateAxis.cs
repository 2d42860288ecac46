/*
 * Moves the charts' X axis between seconds and absolute dates, and adds and removes channel series
 * on both the main and the overview chart. It also keeps the overview band, its two event markers
 * and the cursors in step with the main chart's X range. Series work goes through SeriesData and
 * pointsByName, both keyed by GUID; the X range comes from DataMinimums and DataMaximums. Callers
 * changing series are expected to call SuperPreSeriesChange first and SuperPostSeriesChange last:
 * the first detaches the cursor and range handlers and suspends updates, and the second recounts
 * and rewires everything.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using LightningChartLib.WinForms.Charting;
using LightningChartLib.WinForms.Charting.Axes;
using LightningChartLib.WinForms.Charting.Annotations;
using LightningChartLib.WinForms.Charting.EventMarkers;
using LightningChartLib.WinForms.Charting.SeriesXY;
using LightningChartLib.WinForms.Charting.Views.ViewXY;
using Microsoft.VisualBasic;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using DevComponents.DotNetBar.SuperGrid;
using System.Linq;
using ElneTix;
using DevComponents.DotNetBar.SuperGrid.Style;
using static ZentaRio.ELVENOChart;

namespace ZentaRio
{
    public partial class ELVENOChart : UserControl
    {

        public void OffsetTimeFromSecondsToDate(ref double TimeOffset, PartClass Parte_in)
        {
            // Adds the axis value of the part's start date to a relative offset in seconds, giving
            // an absolute date-axis value; for example, if the start date converts to 1000 and
            // TimeOffset is 5, TimeOffset becomes 1005. The overview chart's X axis does the
            // conversion.
            double dStart = overviewChart.ViewXY.XAxes[0].DateTimeToAxisValue(Parte_in.DataInizioParte);
            TimeOffset = TimeOffset + dStart;
        }

        //Dopo il caricamento del segnale, trasforma l’asse x in date:
        public void OffsetTimeFromSecondsToDateForAllParts()
        {
            // Charts and cursors are hidden and both charts' updates are suspended first, so the
            // shift below is not redrawn step by step.
            this.Cursor = System.Windows.Forms.Cursors.WaitCursor;

            mainChart.Visible = false;
            overviewChart.Visible = false;

            BeginChartUpdate();
            BeginOverviewUpdate();

            primaryCursor.Visible = false;
            OverviewCursorA.Visible = false;
            secondaryCursor.Visible = false;
            OverviewCursorB.Visible = false;

            // Only the label interpretation changes here; the samples themselves are moved by
            // OffsettaGrafico below.
            mainChart.ViewXY.XAxes[0].ValueType = AxisValueType.DateTime;
            overviewChart.ViewXY.XAxes[0].ValueType = AxisValueType.DateTime;

            //' Timestamp is a Date, so first it must be translated in a Seconds Value
            double shiftChartX = overviewChart.ViewXY.XAxes[0].DateTimeToAxisValue(MainPart.DataInizioParte);
            // Both sides are shifted by the main part's start date, so the compared side keeps the
            // same distance from the main side that it had in seconds.
            try
            {
                OffsettaGrafico(shiftChartX, CommonEnums.SIDE.MAIN);

                // only if 2 sides
                if (LoadedFileCount == 2)
                {
                    // The compared side is shifted only when two files are loaded.
                    OffsettaGrafico(shiftChartX, CommonEnums.SIDE.COMPARED);
                }
            }
            catch
            {
            }

            // Fits both X axes, the overview band and ZoomHandler to the limits held in
            // DataMinimums and DataMaximums.
            ResetFullView(LoadedFileCount == 2);

            // Reposition Cursors After Clean
            primaryCursor.ValueAtXAxis += shiftChartX;
            // The cursors move by the same shift so they stay on the same sample; a cursor at 12 s
            // with a shift of 1000 ends at 1012. The overview cursors then copy the main cursors'
            // positions.
            secondaryCursor.ValueAtXAxis += shiftChartX;
            OverviewCursorA.ValueAtXAxis = primaryCursor.ValueAtXAxis;
            OverviewCursorB.ValueAtXAxis = secondaryCursor.ValueAtXAxis;

            // Finally, refresh the UI
            primaryCursor.Visible = true;
            OverviewCursorA.Visible = true;

            // The second cursor pair is shown again only when two cursors are in use; otherwise it
            // stays hidden from the start of the method.
            if (CursorsCount == 2)
            {
                secondaryCursor.Visible = true;
                OverviewCursorB.Visible = true;
            }

            // Refreshes the cursor read-outs while chart updates are still suspended, before
            // EndChartUpdate.
            UpdateCursorDisplay(-1);
            EndChartUpdate();

            mainChart.Visible = true;
            EndOverviewUpdate();

            overviewChart.Visible = true;

            this.Cursor = System.Windows.Forms.Cursors.Default;
            // Runs the full-view reset again once both charts are visible, this time choosing the
            // two-side case from GetSideCount.
            ResetFullView(GetSideCount() == 2);
        }
        
        /// <summary>
        /// Undoes the date conversion: the same steps run with the shift negated, so a cursor at
        /// 1012 with a start-date value of 1000 returns to 12, as long as MainPart.DataInizioParte
        /// has not changed in between.
        /// </summary>
        public void OffsetTimeFromDateToSecondsForAllParts()
        {
            this.Cursor = System.Windows.Forms.Cursors.WaitCursor;

            mainChart.Visible = false;
            overviewChart.Visible = false;

            BeginChartUpdate();
            BeginOverviewUpdate();

            //------------------------------------------------------------------
            primaryCursor.Visible = false;
            OverviewCursorA.Visible = false;
            secondaryCursor.Visible = false;
            OverviewCursorB.Visible = false;

            mainChart.ViewXY.XAxes[0].ValueType = AxisValueType.Number;

            // Automatic label formatting is switched on only in oscilloscope mode; other modes
            // keep whatever setting the axis already has.
            if (chartControlMode == ELVENOChart.ChartMode.OSCILLOSCOPEMODE) {mainChart.ViewXY.XAxes[0].AutoFormatLabels = true; }

            overviewChart.ViewXY.XAxes[0].ValueType = AxisValueType.Number;

            if (chartControlMode == ELVENOChart.ChartMode.OSCILLOSCOPEMODE) {overviewChart.ViewXY.XAxes[0].AutoFormatLabels = true; }

            // The negative of the start date's axis value, subtracted from every series and cursor
            // below.
            double shiftChartX = -overviewChart.ViewXY.XAxes[0].DateTimeToAxisValue(MainPart.DataInizioParte);
            
            try
            {
                OffsettaGrafico(shiftChartX, CommonEnums.SIDE.MAIN);
                // only if 2 sides
                if (LoadedFileCount == 2)
                {
                    OffsettaGrafico(shiftChartX, CommonEnums.SIDE.COMPARED);
                }
            }
            catch
            {
            }

            ResetFullView(LoadedFileCount == 2);

            // Reposition Cursors After Clean
            primaryCursor.ValueAtXAxis += shiftChartX;
            secondaryCursor.ValueAtXAxis += shiftChartX;
            OverviewCursorA.ValueAtXAxis = primaryCursor.ValueAtXAxis;
            OverviewCursorB.ValueAtXAxis = secondaryCursor.ValueAtXAxis;

            // Finally, refresh the UI
            primaryCursor.Visible = true;
            OverviewCursorA.Visible = true;

            if (CursorsCount == 2)
            {
                secondaryCursor.Visible = true;
                OverviewCursorB.Visible = true;
            }

            UpdateCursorDisplay(-1);
            EndChartUpdate();

            mainChart.Visible = true;
            EndOverviewUpdate();

            overviewChart.Visible = true;

            this.Cursor = System.Windows.Forms.Cursors.Default;
            ResetFullView(GetSideCount() == 2);
        }

        private void DoNothing()
        {
        }

        /// <summary>
        /// Updates the shared maximum frequency and works out the series' X limits from its
        /// original values. It then packs every channel property into a SimpleSeriesDataClass and
        /// hands it to AddSeriesToCharts. Any exception shows message 51 and returns false.
        /// </summary>
        private bool AddSeries(string GUID, double[] MatriceOriginaleValori, double[] MatriceFinaleValori, double ValoreOffset, int originalPartIndex, CommonEnums.SIDE side, int zeroBasedSegment, string channelFactoryName, string channelDisplayName, string deviceName, string idSymbol, string unit, string format, int efiId, int size, double g1, double o1, double g2, double o2, double g3, double o3, bool signed, bool isFloat, double minimum, double maximum, double minimumValue, double maximumValue, bool variableSamplingRate, double averageSamplingRate, double minimumSamplingRate, double maximumSamplingRate, int linePenWidth, int lineType, bool managed, bool seriesVisible, bool axisVisible, Color seriesColor, string formula, double currentValues1, int currentValues1XIndex, double currentValues2, int currentValues2XIndex, double minimumBetweenCursors, int minimumBetweenCursorsIndex, double maximumBetweenCursors, int maximumBetweenCursorsIndex, double averageBetweenCursors, double differenceBetweenCursors)
        {
            // MaxFrequency is shared and only grows: rates of 500 and then 1000 leave 1000, and a
            // later 200 leaves it at 1000.
            if (TimeAndFrequencyStaticClass.MaxFrequency < maximumSamplingRate)
                TimeAndFrequencyStaticClass.MaxFrequency = maximumSamplingRate;

            try
            {
                // CUR V.4.2 alla creazione di nuovi gruppi e' possibile ottenere una
                //            durata nulla
                double seriesStartValue = 0;
                // Start and end are the first and last original values plus the offset. For values
                // 0 to 9.5 with an offset of 100, they are 100 and 109.5. An empty array keeps
                // both at 0.
                double seriesEndValue = 0;
                if (MatriceOriginaleValori.Length != 0) { seriesStartValue = MatriceOriginaleValori[0] + ValoreOffset; }
                if (MatriceOriginaleValori.Length != 0) { seriesEndValue = MatriceOriginaleValori[MatriceOriginaleValori.Length - 1] + ValoreOffset; }
                
                // The sample count stored is the length of the original array.
                SimpleSeriesDataClass newSeriesData = new SimpleSeriesDataClass(originalPartIndex,
                                                                       side,
                                                                       zeroBasedSegment,
                                                                       channelFactoryName,
                                                                       channelDisplayName,
                                                                       deviceName,
                                                                       idSymbol,
                                                                       unit,
                                                                       format,
                                                                       efiId,
                                                                       size,
                                                                       g1,
                                                                       o1,
                                                                       g2,
                                                                       o2,
                                                                       g3,
                                                                       o3,
                                                                       signed,
                                                                       isFloat,
                                                                       minimum,
                                                                       maximum,
                                                                       minimumValue,
                                                                       maximumValue,
                                                                       variableSamplingRate,
                                                                       averageSamplingRate,
                                                                       minimumSamplingRate,
                                                                       maximumSamplingRate,
                                                                       seriesStartValue,
                                                                       seriesEndValue,
                                                                       MatriceOriginaleValori.Length,
                                                                       linePenWidth,
                                                                       lineType,
                                                                       managed,
                                                                       seriesVisible,
                                                                       axisVisible,
                                                                       seriesColor,
                                                                       formula,
                                                                       currentValues1,
                                                                       currentValues1XIndex,
                                                                       currentValues2,
                                                                       currentValues2XIndex,

                                                                       minimumBetweenCursors,
                                                                       minimumBetweenCursorsIndex,
                                                                       maximumBetweenCursors,
                                                                       maximumBetweenCursorsIndex,

                                                                       averageBetweenCursors,
                                                                       differenceBetweenCursors);

                // The Y axes take the channel's factory name as title, its unit and its minimum and
                // maximum as range.
                return AddSeriesToCharts(side, GUID, MatriceOriginaleValori, MatriceFinaleValori, ValoreOffset,newSeriesData, channelFactoryName, unit, minimum, maximum, seriesColor,linePenWidth, zeroBasedSegment);
            }
            catch (Exception ex)
            {
                // The exception message goes to the debug output before the user sees message 51.
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message); 

                string[] dummy = null;
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, 51, dummy);
                return false;
            }
        }

        /// <summary>
        /// Builds a series in a fixed order: registry entry, main Y axis, main series, filtered
        /// points, style, overview Y axis, then the clone on the overview chart. When a step fails,
        /// everything the earlier steps created is removed, so a false result leaves no part of the
        /// series behind. Only a full run returns true.
        /// </summary>
        private bool AddSeriesToCharts(ElneTix.CommonEnums.SIDE side, string GUID, double[] MatriceOriginaleValori, double[] MatriceFinaleValori, double ValoreOffset, SimpleSeriesDataClass newSeriesData, string channelFactoryName, string unit, double minimum, double maximum, Color seriesColor, int linePenWidth, int zeroBasedSegment)
        {

            try
            {
                // If registering throws, nothing else exists yet, so only the message is shown.
                SeriesData.Add(newSeriesData, GUID);
            }
            catch
            {
                string[] dummy_01 = null;
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, 51, dummy_01);

                return false;
            }

            AxisY v_axisChartY = default(AxisY);
            AxisY v_axisZoomY = default(AxisY);
            try
            {
                // The main chart's Y axis is placed on the series' own segment, while the overview
                // axis below always uses segment 0.
                v_axisChartY = CreateYAxis(mainChart, minimum, maximum, channelFactoryName, unit, seriesColor, zeroBasedSegment, false, true);
            }
            catch
            {
                string[] dummy_02 = null;
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, 51, dummy_02);

                // Rollback removes the registry entry and any points already cached under the
                // GUID.
                SeriesData.Remove(GUID);
                if (pointsByName.ContainsKey(GUID))
                    pointsByName.Remove(GUID);

                return false;
            }
            try
            {
                // The line type is read back from the stored series data, since it is not one of
                // this method's parameters.
                int lineType = SeriesData.GetLineType(GUID);
                CreateSeries(GUID, v_axisChartY, lineType);
            }
            catch
            {
                string[] dummy_03 = null;
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, 51, dummy_03);

                RemoveSeriesFromChart(mainChart, GUID);
                mainChart.ViewXY.YAxes.Remove(v_axisChartY);

                SeriesData.Remove(GUID);
                if (pointsByName.ContainsKey(GUID))
                    pointsByName.Remove(GUID);

                return false;
            }
            // A false result from SetFilteredPoints gets the same rollback as an exception, but
            // shows no message box here.
            if (SetFilteredPoints(GUID, MatriceFinaleValori, MatriceOriginaleValori, ValoreOffset, side) == false)
            {
                RemoveSeriesFromChart(mainChart, GUID);
                mainChart.ViewXY.YAxes.Remove(v_axisChartY);

                SeriesData.Remove(GUID);
                if (pointsByName.ContainsKey(GUID))
                    pointsByName.Remove(GUID);
                return false;
            }
            
            // The style is applied only once the points are in place.
            this.ApplySeriesStyle(GUID, channelFactoryName, seriesColor, linePenWidth, false);

            try
            {
                v_axisZoomY = CreateYAxis(overviewChart, minimum, maximum, channelFactoryName, unit, seriesColor, 0, false, false);
            }
            catch
            {
                string[] dummy_04 = null;
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, 51, dummy_04);

                // At this point only main-chart objects exist, so only they and the registry
                // entries are removed.
                RemoveSeriesFromChart(mainChart, GUID);
                mainChart.ViewXY.YAxes.Remove(v_axisChartY);

                SeriesData.Remove(GUID);
                if (pointsByName.ContainsKey(GUID))
                    pointsByName.Remove(GUID);

                return false;
            }
            try
            {
                // Copies the series to the overview chart on its new Y axis; a failure here undoes
                // the work on both charts.
                this.ClonedSeriesToZoomChartOnCurrentZoomXAxis(GUID, v_axisZoomY, false);
            }
            catch (Exception ex)
            {
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message);

                string[] dummy_05 = null;
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, Microsoft.VisualBasic.MsgBoxStyle.OkOnly, 51, dummy_05);

                RemoveSeriesFromChart(overviewChart, GUID);
                overviewChart.ViewXY.YAxes.Remove(v_axisZoomY);

                RemoveSeriesFromChart(mainChart, GUID);
                mainChart.ViewXY.YAxes.Remove(v_axisChartY);


                SeriesData.Remove(GUID);
                if (pointsByName.ContainsKey(GUID))
                    pointsByName.Remove(GUID);

                return false;
            }

            return true;
        }

        /// <summary>
        /// With two charts the X range is the union of both sides: side 0 covering 0–10 and side 1
        /// covering 2–15 give 0–15. Otherwise only side 0 is used. The range goes to both X axes,
        /// the overview band and ZoomHandler, and listeners are then notified.
        /// </summary>
        public void ResetFullView(bool TwoCharts)
        {
            double absoluteMinX;
            double absoluteMaxX;

            if (TwoCharts)
            {
                // Get X Axis Range for 2 Sides
                if (DataMinimums[0] < DataMinimums[1])
                    absoluteMinX = DataMinimums[0];
                else
                    absoluteMinX = DataMinimums[1];

                if (DataMaximums[0] > DataMaximums[1])
                    absoluteMaxX = DataMaximums[0];
                else
                    absoluteMaxX = DataMaximums[1];
            }
            else
            {
                absoluteMinX = DataMinimums[0];
                absoluteMaxX = DataMaximums[0];
            }

            this.PerformProgrammaticMainChartXRange(absoluteMinX, absoluteMaxX);
            this.PerformProgrammaticZoomChartXRange(absoluteMinX, absoluteMaxX);
            this.SetBandRange(absoluteMinX, absoluteMaxX);
            ZoomHandler.Reset(absoluteMinX, absoluteMaxX);

            NotifyRangeChanged();
        }

        public void SuperPreSeriesChange(bool chartsRemainVisible)
        {

            // Stopping the background value updater and detaching every cursor handler first keeps
            // them from running against series that are being changed.
            this.backgroundValuesUpdater_is_active = false;

            this.SetCursorPositionHandler(false);

            this.SetCursor0MouseDownHandler(false);
            this.SetCursor0MouseUpHandler(false);
            this.SetCursor1PositionHandler(false);
            this.SetCursor1MouseDownHandler(false);
            this.ToggleCursorMouseUp(false);
            this.ToggleFirstCursorPositionChanged(false);
            this.ToggleFirstCursorMouseClick(false);
            this.ToggleSecondCursorPositionChanged(false);
            this.ToggleSecondCursorMouseClick(false);

            // With false, both charts stay hidden until SuperPostSeriesChange shows them again.
            this.mainChart.Visible = chartsRemainVisible;
            this.overviewChart.Visible = chartsRemainVisible;

            // Updates are suspended and range-changed notifications are switched off last.
            // SuperPostSeriesChange reverses these steps.
            ResetActiveSegment();
            BeginOverviewUpdate();
            BeginChartUpdate();
            SetRangeChangedHandler(false);
        }

        private void ClearSeriesGroupWithNotifications(CommonEnums.SIDE side, string GUID)
        {
            // Bracketing the clear with the pre and post calls keeps the handlers detached and the
            // charts hidden while series and axes are removed.
            this.SuperPreSeriesChange(false);
            this.ClearSeriesGroup(side, GUID);
            this.SuperPostSeriesChange();
        }

        public void SuperPostSeriesChange()
        {
            // Temporary indexes are reset before the segment count and layout are recomputed from
            // the remaining series.
            SeriesData.ResetTemporarySeriesIndexes();
            // general call for all charts
            SetSegmentCount_WithoutUpdate(true);
            SizeChanged_Code();

            UpdateCursorDisplay(-1);
            SetRangeChangedHandler(true);

            // Both charts are shown before their updates end, so the resumed rendering draws
            // visible controls.
            overviewChart.Visible = true; // zoom
            mainChart.Visible = true; // chart

            EndOverviewUpdate();
            EndChartUpdate();

            this.backgroundValuesUpdater_is_active = true;
            this.SetCursorPositionHandler(true);
            this.SetCursor0MouseDownHandler(true);
            this.SetCursor0MouseUpHandler(true);
            this.SetCursor1PositionHandler(true);
            this.SetCursor1MouseDownHandler(true);
            this.ToggleCursorMouseUp(true);
            // The first and second cursors' PositionChanged and MouseClick handlers are reattached
            // only outside oscilloscope mode, so in that mode they stay detached after
            // SuperPreSeriesChange.
            if (chartControlMode != ChartMode.OSCILLOSCOPEMODE)
            {
                this.ToggleFirstCursorPositionChanged(true);
                this.ToggleFirstCursorMouseClick(true);
                this.ToggleSecondCursorPositionChanged(true);
                this.ToggleSecondCursorMouseClick(true);
            }

            // The series count is taken from the registry after the change, and the
            // visible-channel count is reset to 0.
            seriesCount = SeriesData.Count();
            channelVisibleCount = 0;
        }

        #region "graph time axis format conversions"
        /// <returns>
        /// true if shown data are time based
        /// </returns>
        public bool ChartControlTimeFlag()
        {
            // With two files, the data count as time-based only when both parts are; any other
            // file count gives false.
            if (LoadedFileCount == 1)
            {
                return MainPart.timeFlag;
            }
            else if (LoadedFileCount == 2)
            {
                return (MainPart.timeFlag && ComparedPart.timeFlag);
            }
            else
                return false;

        }
        #endregion

        #region operations on series group

        /// <summary>
        /// Removes every series on the given side, plus the series keyed by GUID whatever its side.
        /// Then it removes the side's bands, line-series cursors and annotations, resets the side's
        /// duration and the channel counters, and repaints both charts.
        /// </summary>
        public void ClearSeriesGroup(CommonEnums.SIDE side, string GUID)
        {
            bool restart_cleaning = false;

            // The loop runs over a copy of the dictionary, so entries can be removed from
            // SeriesData inside it.
            foreach (string kvp_key in SeriesData.GetACopyOfPrivateDictionary().Keys)
            {
                // The non-short-circuit | means GetSide is called even for the key that matches
                // GUID.
                if ((SeriesData.GetSide(kvp_key) == side) | (kvp_key == GUID))
                {
                    // A negative index means the series has no Y axis on that chart, and removal
                    // is skipped.
                    int valore = this.GetAssignYAxisIndex(mainChart, kvp_key);
                    if (valore >= 0)
                    {
                        // The range handler is detached before the axis is removed, so the removed
                        // axis no longer calls OnYAxisRangeChanged.
                        mainChart.ViewXY.YAxes[valore].RangeChanged -= OnYAxisRangeChanged;
                        mainChart.ViewXY.YAxes.RemoveAt(valore);
                    }
                    RemoveSeriesFromChart(mainChart, kvp_key);

                    valore = this.GetAssignYAxisIndex(overviewChart, kvp_key);
                    if (valore >= 0) overviewChart.ViewXY.YAxes.RemoveAt(valore);
                    RemoveSeriesFromChart(overviewChart, kvp_key);

                    // The series' grid row is removed when one exists, which keeps the grid in
                    // step with SeriesData.
                    int rowidx = GetDataGridRowIndexFromGUID(kvp_key);
                    if (rowidx > -1)
                        seriesDataGrid.Rows.RemoveAt(rowidx);

                    SeriesData.Remove(kvp_key);
                    if (pointsByName.ContainsKey(kvp_key))
                        pointsByName.Remove(kvp_key);
                }
            }

            // bands cleaning
            do
            {
                // Each removal shifts the later indexes, so the scan starts over after every
                // removal and ends after a full pass finds no match. Every band's Tag must hold a
                // SIDE value for the unboxing cast to work.
                restart_cleaning = false;
                for (int i = 0; i <= mainChart.ViewXY.Bands.Count - 1; i++)
                {
                    if ((CommonEnums.SIDE)mainChart.ViewXY.Bands[i].Tag == side)
                    {
                        mainChart.ViewXY.Bands.RemoveAt(i);
                        restart_cleaning = true;
                        break;
                    }
                }
            } while (restart_cleaning);
            do
            {
                restart_cleaning = false;
                for (int i = 0; i <= overviewChart.ViewXY.Bands.Count - 1; i++)
                {
                    if ((CommonEnums.SIDE)overviewChart.ViewXY.Bands[i].Tag == side)
                    {
                        overviewChart.ViewXY.Bands.RemoveAt(i);
                        restart_cleaning = true;
                        break;
                    }
                }
            } while (restart_cleaning);

            seriesCount = SeriesData.Count();
            // Duration is indexed by the side's enum value and is reset only for MAIN or COMPARED.
            if (side == CommonEnums.SIDE.MAIN | side == CommonEnums.SIDE.COMPARED)
            {
                Duration[(int)side] = 0;
            }
            // The visible-channel and sort counters start again from 0 for the series added next.
            channelVisibleCount = 0;
            channelSortIndex = 0;
            // cleaning of Chart
            for (int i = mainChart.ViewXY.LineSeriesCursors.Count - 1; i >= 0 + 2; i += (-1))
            {
                // Cursors are scanned backwards so RemoveAt does not shift any that have not yet
                // been checked. The cursors at indexes 0 and 1 are never removed, whatever their
                // Tag.
                if ((CommonEnums.SIDE)mainChart.ViewXY.LineSeriesCursors[i].Tag == side)
                {
                    mainChart.ViewXY.LineSeriesCursors.RemoveAt(i);
                }
            }
            // cleaning of Zoom
            for (int i = overviewChart.ViewXY.LineSeriesCursors.Count - 1; i >= 0 + 2; i += (-1))
            {
                // The overview chart's cursors follow the same rule, keeping indexes 0 and 1.
                if ((CommonEnums.SIDE)overviewChart.ViewXY.LineSeriesCursors[i].Tag == side)
                {
                    overviewChart.ViewXY.LineSeriesCursors.RemoveAt(i);
                }
            }
            // The annotation at index 0 is always kept; later annotations are removed when tagged
            // with the side.
            for (int i = mainChart.ViewXY.Annotations.Count - 1; i >= 0 + 1; i += (-1))
            {
                if ((CommonEnums.SIDE)mainChart.ViewXY.Annotations[i].Tag == side)
                {
                    mainChart.ViewXY.Annotations.RemoveAt(i);
                }
            }
            
            // A full repaint redraws both charts after all the removals.
            mainChart.FullRepaint();
            overviewChart.FullRepaint();
        }
        #endregion

        /// <summary>
        /// When the band on the zoom chart changes, applies its range
        /// to the main chart x axis and updates the band markers
        /// </summary>
        private void OnBandValuesChanged(object sender, ValuesChangedEventArgs e)
        {
            // Dragging the overview band sets the main X axis to the band's range, ordered low to
            // high, so a band with begin 30 and end 10 gives 10–30. The event markers keep the raw
            // begin and end.
            var chart = mainChart;
            var zoom = overviewChart;
            double dBegin = e.NewBeginValue;
            double dEnd = e.NewEndValue;
            if (chart != null)
            {
                // Nothing happens when the axis already shows that range. Range handlers are
                // switched off around SetRange so the main axis does not push the range back into
                // the band.
                if (chart.ViewXY.XAxes[0].Minimum != Math.Min(dBegin, dEnd) || chart.ViewXY.XAxes[0].Maximum != Math.Max(dBegin, dEnd))
                {
                    this.SetRangeChangedHandler(false);
                    chart.BeginUpdate();
                    chart.ViewXY.XAxes[0].SetRange(Math.Min(dBegin, dEnd), Math.Max(dBegin, dEnd));
                    // Marker labels are rounded to whole numbers, so 12.6 shows as "13".
                    if (zoom.ViewXY.ChartEventMarkers.Count > 0)
                    {
                        zoom.ViewXY.ChartEventMarkers[0].XValue = dBegin;
                        zoom.ViewXY.ChartEventMarkers[1].XValue = dEnd;
                        zoom.ViewXY.ChartEventMarkers[0].Label.Text = dBegin.ToString("0");
                        zoom.ViewXY.ChartEventMarkers[1].Label.Text = dEnd.ToString("0");
                    }
                    chart.EndUpdate();
                    this.SetRangeChangedHandler(true);
                }
            }
        }

        private void OnXAxisRangeChanged2(object sender, LightningChartLib.WinForms.Charting.Axes.RangeChangedEventArgs e)
        {
            // When the main X axis range changes, the overview band follows it, with range
            // handlers switched off so the band move is not fed back to the axis.
            e.CancelRendering = true;
            if (overviewChart != null)
            {
                this.SetRangeChangedHandler(false);
                SetBandRange(e.NewMin, e.NewMax);
                this.SetRangeChangedHandler(true);
            }
        }

        /// <summary>
        /// When the main chart is updated, and the two charts are visible,
        /// moves the band on the zoom chart accordingly
        /// </summary>
        private void SetBandRange(double dAxisMin, double dAxisMax)
        {
            // The band's own ValuesChanged handler is detached while the band is moved, so
            // OnBandValuesChanged does not set the main axis again. Once a band exists, event
            // markers 0 and 1 are expected to exist as well.
            var zoom = overviewChart;
            if (zoom != null && zoom.ViewXY.Bands.Count > 0)
            {
                overviewChart.ViewXY.Bands[0].ValuesChanged -= OnBandValuesChanged;
                zoom.BeginUpdate();
                zoom.ViewXY.Bands[0].ValueBegin = dAxisMin;
                zoom.ViewXY.Bands[0].ValueEnd = dAxisMax;
                zoom.ViewXY.ChartEventMarkers[0].XValue = dAxisMin;
                zoom.ViewXY.ChartEventMarkers[0].Label.Text = dAxisMin.ToString("0");
                zoom.ViewXY.ChartEventMarkers[1].XValue = dAxisMax;
                zoom.ViewXY.ChartEventMarkers[1].Label.Text = dAxisMax.ToString("0");
                zoom.EndUpdate();
                overviewChart.ViewXY.Bands[0].ValuesChanged += OnBandValuesChanged;
            }
        }

        private void OnEventMarkerPositionChanged(Object sender, PositionChangedChartEventMarkerEventArgs e)
        {
            var zoom = overviewChart;
            // only on two-chart mode, otherwise if 0 band may not exist
            if (zoom != null && zoom.ViewXY.Bands.Count > 0)
            {
                zoom.BeginUpdate();

                // Marker 0 sets the band's start and marker 1 sets its end; any other sender
                // leaves the band unchanged.
                if (sender == overviewChart.ViewXY.ChartEventMarkers[0])
                {
                    zoom.ViewXY.Bands[0].ValueBegin = ((ChartEventMarker)sender).XValue;
                }
                else if (sender == overviewChart.ViewXY.ChartEventMarkers[1])
                {
                    zoom.ViewXY.Bands[0].ValueEnd = ((ChartEventMarker)sender).XValue;
                }

                ((ChartEventMarker)sender).ResetLocation(); // force marker back to valued place
                zoom.EndUpdate();
            }
        }

        #region finish drag charts: zoom on charts only (not on parts)
        /// <summary>
        /// CUR V.4.4: la vista dello zoom chart non deve essere impostata
        /// ciecamente alla fine dello spostamento del cursore. Perche si spiazza
        /// gli inizi dei PART.
        /// </summary>
        private void OnTopChartPositionChanged(Object sender, LightningChartLib.WinForms.Charting.Views.ViewXY.PositionChangedEventArgs e)
        {
            // Cursor moves made while isChangingCursor is set are ignored; otherwise rendering is
            // cancelled and the first cursor's change is applied.
            if (this.isChangingCursor == true)
                return;

            e.CancelRendering = true;
            ApplyTopChartPosition();
        }

        private void ApplyTopChartPosition()
        {
            // Cursor read-out 0 is refreshed inside an update block, and the overview cursors are
            // synced after the block ends.
            BeginChartUpdate();

            this.UpdateCursorDisplay(0);
            this.EndChartUpdate();
            this.SyncOverviewCursors();
        }

        private void OnTopLeftCursorMouseDown(Object sender, MouseEventArgs e)
        {
            // Pressing or releasing the first cursor marks cursor 0 as the last one used.
            this.SetLastUsedCursorIndex(0);
        }

        private void OnTopLeftCursorMouseUp(Object sender, MouseEventArgs e)
        {
            this.SetLastUsedCursorIndex(0);
        }

        /// <summary>
        /// CUR V.4.4: la vista dello zoom chart non deve essere impostata
        /// ciecamente alla fine dello spostamento del cursore. Perche si spiazza
        /// gli inizi dei PART.
        /// </summary>
        private void OnBottomChartPositionChanged(Object sender, LightningChartLib.WinForms.Charting.Views.ViewXY.PositionChangedEventArgs e)
        {
            // Same as the first-cursor handler, but for cursor 1.
            if (this.isChangingCursor == true)
                return;

            e.CancelRendering = true;
            ApplyBottomChartPosition();
        }

        private void ApplyBottomChartPosition()
        {
            // Cursor read-out 1 is refreshed, and the overview cursors are then synced to the main
            // ones.
            BeginChartUpdate();
            this.UpdateCursorDisplay(1);
            this.EndChartUpdate();
            this.SyncOverviewCursors();
        }

        private void OnBottomLeftCursorMouseDown(Object sender, MouseEventArgs e)
        {
            // Pressing or releasing the second cursor marks cursor 1 as the last one used.
            this.SetLastUsedCursorIndex(1);
        }

        private void OnBottomLeftCursorMouseUp(Object sender, MouseEventArgs e)
        {
            this.SetLastUsedCursorIndex(1);
        }

        private void OnCursorPositionChanged(Object sender, LightningChartLib.WinForms.Charting.Views.ViewXY.PositionChangedEventArgs e)
        {
            // Any overview cursor move syncs the main cursors from overview index 0, whichever
            // cursor sent the event.
            e.CancelRendering = true;
            SyncCursorsFromOverview(0);
        }
        #endregion
    }
}
