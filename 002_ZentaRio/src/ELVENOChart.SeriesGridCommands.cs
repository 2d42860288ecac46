/*
 * Runs the series grid of the chart control: its right-click menu, batch edits that copy one
 * cell's value to every selected channel, automatic Y range fitting, a channel details report,
 * colour picking, and keeping series and axis visibility in step between the grid, SeriesData and
 * the main and overview charts. Each grid row is tied to a series through its GUIDC cell, and
 * edits flow from the cell into SeriesData and then into chart series and axes. Batch operations
 * first unhook the grid's handlers through LockSeriesDataGridEvents, so that their own cell writes
 * don't re-enter the per-cell handlers. They wrap chart changes in BeginChartUpdate/EndChartUpdate
 * and re-hook the handlers as their last step. The context menu saves the clicked cell in
 * contextRowIndex and contextColumnIndex, and the apply-to-all handler reads them when it runs.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using AlsaVo;
using LightningChartLib.WinForms.Charting;
using LightningChartLib.WinForms.Charting.Axes;
using GallaNor;
using ElneTix;
using LandaVik;
using RemotableChartValueGetSetInterface;

namespace ZentaRio
{
    public partial class ELVENOChart : UserControl
    {
        /// <summary>
        /// Detaches (lockFlag true) or reattaches (false) the grid's event handlers, using
        /// EventsSuspendCount as a guard. Through this method the count only ever moves between 0
        /// and 1, so the handlers are never attached twice or detached twice.
        /// </summary>
        public void LockSeriesDataGridEvents(bool lockFlag)
        {
            if (lockFlag)
            {
                // Only a lock taken from the unlocked state does anything. A second lock while
                // already locked leaves the count at 1, so the very next unlock reattaches
                // everything.
                if (EventsSuspendCount == 0)
                {
                    // Layout is suspended here and resumed in the unlock branch, so the grid does
                    // not re-layout after each cell write in a batch.
                    seriesDataGrid.SuspendLayout();
                    seriesDataGrid.CellDoubleClick -= HandleGridCellClick;
                    seriesDataGrid.CellClick -= HandleGridCellClick;
                    seriesDataGrid.CellContentClick -= OnCellContentClick;
                    seriesDataGrid.CurrentCellDirtyStateChanged -= OnSeriesGridCurrentCellChanged;
                    seriesDataGrid.CellValueChanged -= OnCellValueChanged;
                    seriesDataGrid.CellMouseDown -= OnCellMouseDown;
                    seriesDataGrid.SelectionChanged -= OnSeriesSelectionChanged;
                    seriesDataGrid.Sorted -= HandleGridSortChanged;
                    seriesDataGrid.ColumnDisplayIndexChanged -= OnColumnDisplayIndexChanged;
                    seriesDataGrid.CellMouseEnter -= OnGridCellSelected;
                    seriesDataGrid.CellMouseLeave -= OnGridCellLeave;
                    seriesDataGrid.DataError -= SeriesDataGrid_DataError;
                    seriesDataGrid.VisibleChanged -= HandleGridResize;
                    // Incremented after the handlers are removed, so the count reads 1 exactly
                    // while the grid is detached.
                    EventsSuspendCount++;
                }
            }
            else if (EventsSuspendCount == 1)
            {
                // Unlock acts only when the count is 1. An unlock without a lock finds 0 and does
                // nothing, which keeps each handler from being added a second time and firing
                // twice. This list must match the removal list above one for one.
                seriesDataGrid.CellDoubleClick += HandleGridCellClick;
                seriesDataGrid.CellClick += HandleGridCellClick;
                seriesDataGrid.CellContentClick += OnCellContentClick;
                seriesDataGrid.CurrentCellDirtyStateChanged += OnSeriesGridCurrentCellChanged;
                seriesDataGrid.CellValueChanged += OnCellValueChanged;
                seriesDataGrid.CellMouseDown += OnCellMouseDown;
                seriesDataGrid.SelectionChanged += OnSeriesSelectionChanged;
                seriesDataGrid.Sorted += HandleGridSortChanged;
                seriesDataGrid.ColumnDisplayIndexChanged += OnColumnDisplayIndexChanged;
                seriesDataGrid.CellMouseEnter += OnGridCellSelected;
                seriesDataGrid.CellMouseLeave += OnGridCellLeave;
                seriesDataGrid.DataError += SeriesDataGrid_DataError;
                seriesDataGrid.VisibleChanged += HandleGridResize;
                seriesDataGrid.ResumeLayout();
                // Back to 0, so the next lock call detaches the handlers again.
                EventsSuspendCount--;
            }
        }
        /// <summary>
        /// Every mouse button reaches ShowContextMenu, which ignores all but the right button.
        /// </summary>
        private void OnCellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            ShowContextMenu(e.Button, e.RowIndex, e.ColumnIndex);
        }

        /// <summary>
        /// rowIndex and columnIndex are those of the clicked cell. The
        /// menu is rebuilt from scratch on every right click.
        /// </summary>
        private void ShowContextMenu(MouseButtons button, int rowIndex, int columnIndex)
        {
            // Left and middle clicks pass through without building a menu.
            if (button == MouseButtons.Right)
            {
                // CREATE CONTEXTUAL MENU FOR DATAGRID

                var selectedRows = GetSelectedVisibleRowIndices().ToList();
                // With no visible selected rows there is nothing for the menu items to act on, so
                // no menu is shown.
                if (selectedRows.Count == 0)
                {
                    return;
                }

                // Clearing drops the items of the previous menu together with their Click
                // subscriptions. Each opening then adds fresh items with one handler each.
                channelContextMenuStrip.Items.Clear();
                channelContextMenuStrip.Items.Add(LanguageAndUIStaticClass.Tr("ChannelDetails")).Click += ShowChannelDetails;
                channelContextMenuStrip.Items.Add(LanguageAndUIStaticClass.Tr("AutoMinMax")).Click += AutoMinMax;

                // The copy-to-all item is offered only when more than one row is selected and a
                // real column was clicked. A row-header click reports columnIndex -1.
                if (selectedRows.Count > 1 && columnIndex >= 0)
                {
                    // The eight names below are the columns that ApplyGridValueToSeries knows how
                    // to push into the charts.
                    switch (seriesDataGrid.Columns[columnIndex].Name ?? "")
                    {
                        case "VisibleC":
                        case "MinimumC":
                        case "MaximumC":
                        case "SegmentC":
                        case "AxisIsVisibleC":
                        case "FormatC":
                        case "ThicknessC":
                        case "LineTypeC":
                            {
                                // Right Click in a cell that supports copy to all
                                if (rowIndex >= 0 && columnIndex >= 0)
                                {
                                    // Saved because the menu item's Click handler only receives
                                    // sender and EventArgs. ApplyCellValueToAllSelectedChannels
                                    // reads these fields to find the source cell.
                                    contextColumnIndex = columnIndex;
                                    contextRowIndex = rowIndex;
                                    // The label shows the column header and the current cell
                                    // value, for example "(Thickness = 2)", so the user sees what
                                    // will be copied.
                                    channelContextMenuStrip.Items.Add(LanguageAndUIStaticClass.Tr("ApplyCellValueToAllSelectedChannels") + " (" + seriesDataGrid.Columns[columnIndex].HeaderText + " = " + seriesDataGrid.Rows[rowIndex].Cells[columnIndex].Value + ")").Click += ApplyCellValueToAllSelectedChannels;
                                }
                                break;
                            }
                    }
                }

                // Places the menu at the mouse. The screen cursor position is shifted by the
                // control's Left and by Top plus the owner form's top from
                // IxneLor.FormAndControlModule, then moved 30 pixels down.
                channelContextMenuStrip.Show(this, new Point(Cursor.Position.X - Left, Cursor.Position.Y + 30 - (Top + IxneLor.FormAndControlModule.ActualTop(OwnerForm))));
            }
        }
        /// <summary>
        /// Click handler of the copy-to-all item. It copies the cell saved by ShowContextMenu into
        /// every selected visible row.
        /// </summary>
        private void ApplyCellValueToAllSelectedChannels(object Sender, EventArgs e)
        {
            // The selection is read again when the item is clicked, not taken from when the menu
            // opened.
            var selectedRows = GetSelectedVisibleRowIndices().ToList();
            if (selectedRows.Count == 0)
            {
                return;
            }

            if (contextColumnIndex >= 0 && contextRowIndex >= 0)
            {
                string columnName = seriesDataGrid.Columns[contextColumnIndex].Name;
                // The value is read from the cell at click time, so it matches what the menu label
                // showed only if the cell was not changed in between.
                object value = seriesDataGrid.Rows[contextRowIndex].Cells[contextColumnIndex].Value;

                ApplyGridValueToSeries(selectedRows, columnName, value);
            }
        }
        /// <summary>
        /// Writes value into the column columnName of the rows rowIndices. Grid events stay
        /// locked for the whole batch, so the chart is updated once by the per-column code below,
        /// not once per cell by the grid handlers.
        /// </summary>
        private void ApplyGridValueToSeries(List<int> rowIndices, string columnName, object value)
        {
            if (rowIndices.Count == 0)
            {
                return;
            }

            // Detached first, so the cell writes below do not raise OnCellValueChanged or the
            // selection handlers once per row.
            LockSeriesDataGridEvents(true);

            // Chart redraws are held until EndChartUpdate near the end of this method.
            BeginChartUpdate();

            // The != here compares object references, because value is typed object. Boxed values that
            // are equal can still count as different, so the write may happen even when the values
            // match; that is harmless.
            foreach (int rowIndex in rowIndices)
            {
                //  If the values are not equal, so don't update the same values
                if (seriesDataGrid.Rows[rowIndex].Visible && seriesDataGrid.Rows[rowIndex].Cells[columnName].Value != value)
                {
                    // Only visible rows are written. Rows hidden from the grid keep their own
                    // value even if they are selected.
                    seriesDataGrid.Rows[rowIndex].Cells[columnName].Value = value;
                }
            }

            // Magari non è elegante ma per tutte quelle che serve fare un update del grafico con un update del generale setting on value commit
            // ho semplicemente scritto lo stesso codice che ho scritto negli eventi value changed delle datagridview
            switch (columnName ?? "")
            {
                // Visibility: each visible row's flag goes into SeriesData, and then the charts
                // are regenerated once for the whole batch.
                case "VisibleC":
                    {
                        // grafici rigenerati per aggiornamenti dati sui gridevents
                        ResetActiveSegment();
                        // ------------------------------------------------------
                        foreach (int rowIndex in rowIndices)
                        {
                            DataGridViewRow row = seriesDataGrid.Rows[rowIndex];
                            if (row.Visible)
                            {
                                string GUIDs = Convert.ToString(row.Cells["GUIDC"].Value);
                                bool q = Convert.ToBoolean(row.Cells["VisibleC"].Value);
                                SeriesData.SetSeriesVisible(GUIDs, q);

                                if (!q)
                                {
                                    // With ListaCanaliCompattata set, a channel switched off also
                                    // has its row hidden and deselected. Later loops skip it
                                    // because they check row.Visible.
                                    if (ListaCanaliCompattata)
                                    {
                                        row.Visible = false;
                                        row.Selected = false;
                                    }
                                }
                                else
                                {
                                    // Showing a channel also marks it managed in SeriesData if it
                                    // was not already.
                                    if (!SeriesData.GetManaged(GUIDs))
                                    {
                                        SeriesData.SetManaged(GUIDs, true);
                                    }
                                }
                            }
                        }

                        // Label widths are recalculated before the charts are regenerated, because
                        // the set of shown channels has changed.
                        RecalculateLabelWidths();
                        RegenChartSeriesAndAxesVisibility_WithChartUpdate();
                        SetSeriesSegment();
                        // ------------------------------------------------------
                        break;
                    }

                // Axis visibility: only the flag in SeriesData is updated per row. The chart axes
                // change in the regeneration call after the loop.
                case "AxisIsVisibleC":
                    {
                        // grafici rigenerati per aggiornamenti dati sui gridevents
                        ResetActiveSegment();
                        // ------------------------------------------------------
                        foreach (int rowIndex in rowIndices)
                        {
                            DataGridViewRow row = seriesDataGrid.Rows[rowIndex];
                            if (row.Visible)
                            {
                                string GUIDs = Convert.ToString(row.Cells["GUIDC"].Value);
                                bool a = Convert.ToBoolean(row.Cells["AxisIsVisibleC"].Value);
                                SeriesData.SetAxisVisible(GUIDs, a);
                            }
                        }

                        // The regeneration shows an axis only when both its axis flag and its
                        // series are visible.
                        RegenChartSeriesAndAxesVisibility_WithChartUpdate();
                        SetSeriesSegment();
                        // ------------------------------------------------------
                        break;
                    }

                case "MinimumC":
                case "MaximumC":
                    {
                        // The value is converted once and reused for every row.
                        double c = ToDoubleValue(value);
                        foreach (int rowIndex in rowIndices)
                        {
                            DataGridViewRow row = seriesDataGrid.Rows[rowIndex];
                            if (row.Visible)
                            {
                                // Each row formats the number with its own FormatC and the current
                                // culture. For example, 12.5 with format "0.00" is written as
                                // "12.50".
                                row.Cells[columnName].Value = c.ToString(Convert.ToString(row.Cells["FormatC"].Value));
                                // ApplyGridCellEdit is the same routine that OnCellValueChanged
                                // runs. It is called directly here because the grid events are
                                // detached.
                                ApplyGridCellEdit(row.Cells[columnName].RowIndex, row.Cells[columnName].ColumnIndex);
                            }
                        }

                        break;
                    }

                // Format: SeriesData is updated only for rows whose stored format differs from the
                // cell.
                case "FormatC":
                    {
                        foreach (int rowIndex in rowIndices)
                        {
                            if (seriesDataGrid.Rows[rowIndex].Visible)
                            {
                                string GUIDs = Convert.ToString(seriesDataGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                                string Format = Convert.ToString(seriesDataGrid.Rows[rowIndex].Cells["FormatC"].Value);

                                if (SeriesData.GetFormat(GUIDs) != Format)
                                {
                                    SeriesData.SetFormat(GUIDs, Format);
                                    // The refresh runs inside the loop, once for each row whose
                                    // format actually changed.
                                    RefreshAfterFormatChange();
                                }
                            }
                        }


                        break;
                    }

                // Segment: the cell shows a 1-based segment number, while SeriesData stores it
                // 0-based.
                case "SegmentC":
                    {
                        // grafici rigenerati per aggiornamenti dati sui gridevents
                        ResetActiveSegment();
                        // ------------------------------------------------------
                        foreach (int rowIndex in rowIndices)
                        {
                            DataGridViewRow row = seriesDataGrid.Rows[rowIndex];
                            if (row.Visible)
                            {
                                // For example, a cell value of 3 becomes segment index 2.
                                int k = Convert.ToInt32(row.Cells["SegmentC"].Value) - 1;
                                string GUIDs = Convert.ToString(row.Cells["GUIDC"].Value);
                                ResetActiveSegment();
                                // The stored segment is passed through ClampSegment before it is
                                // compared, and the new index is written only when the two differ.
                                if (ClampSegment(GUIDs, SeriesData.GetSegment(GUIDs)) != k)
                                {
                                    SeriesData.SetSegment(GUIDs, k);
                                }
                            }
                        }

                        // Segments are applied to the chart once after the loop, and then a
                        // repaint is requested.
                        SetSeriesSegment();
                        mainChart.Invalidate();
                        // ------------------------------------------------------
                        break;
                    }

                // Thickness: SeriesData is updated only where it differs from the cell, and the
                // chart lines are restyled once after the loop.
                case "ThicknessC":
                    {
                        foreach (int rowIndex in rowIndices)
                        {
                            if (seriesDataGrid.Rows[rowIndex].Visible)
                            {
                                string GUIDs = Convert.ToString(seriesDataGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                                int Thickness = Convert.ToInt32(seriesDataGrid.Rows[rowIndex].Cells["ThicknessC"].Value);
                                if (SeriesData.GetThickness(GUIDs) != Thickness)
                                {
                                    SeriesData.SetThickness(GUIDs, Thickness);
                                }
                            }
                        }

                        SetSeriesThickness();
                        // ------------------------------------------------------
                        break;
                    }

                // Line type: the cell holds the item's text, but SeriesData stores the item's
                // position in the combo box list.
                case "LineTypeC":
                    {
                        foreach (int rowIndex in rowIndices)
                        {
                            if (seriesDataGrid.Rows[rowIndex].Visible)
                            {
                                string GUIDs = Convert.ToString(seriesDataGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                                string LineType = Convert.ToString(seriesDataGrid.Rows[rowIndex].Cells["LineTypeC"].Value);
                                // -1 means the text matched no combo item, and then the row is
                                // skipped.
                                int ni = -1;
                                var c = (DataGridViewComboBoxCell)seriesDataGrid.Rows[rowIndex].Cells["LineTypeC"];
                                // Finds the position of the text among the combo items. For
                                // example, with items Solid and Dash, the text "Dash" gives 1.
                                for (int row = 0, loopTo1 = c.Items.Count - 1; row <= loopTo1; row++)
                                {
                                    if (c.Items[row].ToString() == LineType)
                                    {
                                        ni = row;
                                        break;
                                    }
                                }

                                if (ni >= 0)
                                {
                                    if (SeriesData.GetLineType(GUIDs) != ni)
                                    {
                                        int prevLineType = SeriesData.GetLineType(GUIDs);
                                        // The previous type is passed along, so
                                        // ApplySeriesLineType receives both the old and the new
                                        // style.
                                        ApplySeriesLineType(GUIDs, prevLineType, ni);
                                    }
                                }
                            }
                        }

                        break;
                    }
            }

            // Runs for every column, including those the switch does not handle.
            UpdateCursorDisplay(-1); // this refresh bottom grid markers areas/sizes

            EndChartUpdate();
            // Sort settings are restored after the cell writes, and then the quick grid is updated
            // from the current selection.
            RestoreGridSortSettings();
            SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
            OnDataRefreshed();

            // The handlers are reattached last, so none of the writes above reach the per-cell
            // handlers.
            LockSeriesDataGridEvents(false);
        }
        /// <summary>
        /// Click handler of the AutoMinMax menu item. It fits the Y range of every selected channel
        /// to its data.
        /// </summary>
        private void AutoMinMax(object Sender, EventArgs e)
        {
            var selectedRows = GetSelectedVisibleRowIndices().ToList();
            if (selectedRows.Count == 0)
            {
                return;
            }

            LockSeriesDataGridEvents(true);

            BeginChartUpdate();
            // The overview chart is held as well, because AutoMinMaxGuids sets its axes too.
            BeginOverviewUpdate();

            if (selectedRows.Count >= 1)
            {
                foreach (int rowIndex in selectedRows)
                {
                    string guid = Convert.ToString(seriesDataGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                    if (guid != "")
                    {
                        // A failure on one channel is swallowed, so the remaining selected
                        // channels are still fitted.
                        try
                        {
                            // False here, so OnYAxisRangeChanged still runs for each axis whose
                            // range is set.
                            var noYAxisRangeChangeEvent = false;
                            AutoMinMaxGuids(guid, noYAxisRangeChangeEvent);
                        }
                        catch
                        {
                        }
                    }
                }
            }


            // grafici rigenerati per aggiornamenti dati sui gridevents

            EndChartUpdate();
            // The sort and quick-grid refresh below runs while events are still detached, and the
            // unlock is the last step.
            EndOverviewUpdate();

            // ------------------------------------------------------


            RestoreGridSortSettings();
            SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();

            LockSeriesDataGridEvents(false);
        }

        /// <summary>
        /// Sets a channel's minimum and maximum in SeriesData to its data range, then applies them
        /// to the Y axis on both charts and to the grid's Min/Max cells. If the grid events are
        /// attached, these cell writes raise CellValueChanged.
        /// </summary>
        public void AutoMinMaxGuids(string GUIDs, bool noYAxisRangeChangeEvent)
        {
            double minimum = SeriesData.GetMinimumValue(GUIDs);
            double maximum = SeriesData.GetMaximumValue(GUIDs);
            // A near-flat channel is widened by 1 on each side so the axis range is not zero. For
            // example, minimum and maximum both 5 become 4 and 6.
            if (Math.Abs(minimum - maximum) < 0.0001d)
            {
                minimum -= 1.0d;
                maximum += 1.0d;
            }

            SeriesData.SetMinimum(GUIDs, minimum);
            SeriesData.SetMaximum(GUIDs, maximum);

            int nIndex;

            // The same axis index is used for the main and the overview chart.
            nIndex = GetAssignYAxisIndex(mainChart, GUIDs);
            if (noYAxisRangeChangeEvent)
            {
                // When noYAxisRangeChangeEvent is true, the handler is removed just around
                // SetRange, so this programmatic change does not reach OnYAxisRangeChanged.
                mainChart.ViewXY.YAxes[nIndex].RangeChanged -= OnYAxisRangeChanged;
            }

            // The values are read back from SeriesData after being set, rather than taken from the
            // locals.
            mainChart.ViewXY.YAxes[nIndex].SetRange(SeriesData.GetMinimum(GUIDs), SeriesData.GetMaximum(GUIDs));
            if (noYAxisRangeChangeEvent)
            {
                mainChart.ViewXY.YAxes[nIndex].RangeChanged += OnYAxisRangeChanged;
            }

            overviewChart.ViewXY.YAxes[nIndex].SetRange(SeriesData.GetMinimum(GUIDs), SeriesData.GetMaximum(GUIDs));

            int nRow = GetDataGridRowIndexFromGUID(GUIDs);

            // Written with the series format and the invariant culture, so the decimal separator
            // is always a dot.
            seriesDataGrid.Rows[nRow].Cells["MinimumC"].Value = SeriesData.GetMinimum(GUIDs).ToString(SeriesData.GetFormat(GUIDs), System.Globalization.CultureInfo.InvariantCulture);
            seriesDataGrid.Rows[nRow].Cells["MaximumC"].Value = SeriesData.GetMaximum(GUIDs).ToString(SeriesData.GetFormat(GUIDs), System.Globalization.CultureInfo.InvariantCulture);

            // Cell colours are updated after both cells hold their new values.
            UpdateMinMaxCellColors(nRow, GUIDs);
        }

        /// <summary>
        /// Click handler of the ChannelDetails item. It builds one text block per selected channel
        /// and shows the whole text in an external viewer.
        /// </summary>
        private void ShowChannelDetails(object sender, EventArgs e)
        {
            var selectedRows = GetSelectedVisibleRowIndices().ToList();
            if (selectedRows.Count == 0)
            {
                return;
            }

            string details = "";
            foreach (int rowIndex in selectedRows)
            {
                string guid = Convert.ToString(seriesDataGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                if (guid != "")
                {
                    // A failure while reading a channel is swallowed. The text built for that
                    // channel up to that point is kept, and the next channel follows.
                    try
                    {
                        int Count = SeriesData.GetXValuesCount(guid);
                        details += LanguageAndUIStaticClass.Tr("ChName") + ": " + SeriesData.GetChannelDisplayName(guid) + "\r\n" + LanguageAndUIStaticClass.Tr("ChFactoryName") + ": " + SeriesData.GetChannelFactoryName(guid) + "\r\n" + LanguageAndUIStaticClass.Tr("ChDeviceName") + ": " + SeriesData.GetDeviceName(guid) + "\r\n" + LanguageAndUIStaticClass.Tr("ChIDSymbol") + ": " + SeriesData.GetIDSymbol(guid) + "\r\n" + LanguageAndUIStaticClass.Tr("Unit") + ": " + SeriesData.GetUnit(guid) + "\r\n\r\n";
                        // The file side is listed only when two files are loaded.
                        if (LoadedFileCount == 2)
                        {
                            details += LanguageAndUIStaticClass.Tr("FileIndex") + ": " + CommonEnums.SideName(SeriesData.GetSide(guid)) + "\r\n\r\n";
                        }

                        details += LanguageAndUIStaticClass.Tr("Sample_Count") + ": " + Count + "\r\n";

                        var iSIDE = SeriesData.GetSide(guid);
                        // Sampling rate and value lines are added only when the channel has
                        // samples and the duration of its side is above zero.
                        if (Count > 0 && Duration[(int)iSIDE] > 0d)
                        {
                            if (SeriesData.GetSamplingRateIsVariable(guid))
                            {
                                details += LanguageAndUIStaticClass.Tr("Average_SR") + ": " + StringModule.NUM_to_STRINGA_decimali_significativi(SeriesData.GetAverageSamplingRate(guid), TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".") + "\r\n" + LanguageAndUIStaticClass.Tr("Minimum_SR") + ": " + StringModule.NUM_to_STRINGA_decimali_significativi(SeriesData.GetMinimumSamplingRate(guid), TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".") + "\r\n" + LanguageAndUIStaticClass.Tr("Maximum_SR") + ": " + StringModule.NUM_to_STRINGA_decimali_significativi(SeriesData.GetMaximumSamplingRate(guid), TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".") + "\r\n";
                            }
                            else
                            {
                                // With a constant rate, the maximum rate is shown as the rate.
                                details += LanguageAndUIStaticClass.Tr("Constant_SR") + ": " + StringModule.NUM_to_STRINGA_decimali_significativi(SeriesData.GetMaximumSamplingRate(guid), TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".") + "\r\n";
                            }

                            details += "\r\n";
                            // Minimum and maximum values are shown with 6 digits and a dot
                            // separator.
                            details += LanguageAndUIStaticClass.Tr("Minimum_Value") + ": " + StringModule.NUM_to_STRINGA_decimali_significativi(SeriesData.GetMinimumValue(guid), 6, ".") + "\r\n" + LanguageAndUIStaticClass.Tr("Maximum_Value") + ": " + StringModule.NUM_to_STRINGA_decimali_significativi(SeriesData.GetMaximumValue(guid), 6, ".") + "\r\n";
                            details += "\r\n";
                        }
                    }
                    catch
                    {
                    }
                }

                // One blank line separates each channel block from the next.
                details += "\r\n";
            }

            // The owner form is disabled while the viewer is open, because the call waits for the
            // viewer to exit.
            OwnerForm.Enabled = false;
            EvneZa.ShowTemporaryTextContentInDefaultApplicationOrECTRTFEditorAndWaitForExit(details);
            OwnerForm.Enabled = true;
        }
        /// <summary>
        /// Content clicks go to the colour handler, which first checks whether the click was in the
        /// colour column.
        /// </summary>
        private void OnCellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            HandleColorCellClick(e.RowIndex, e.ColumnIndex);
        }

        /// <summary>
        /// Opens a colour dialog for a click in the colour column and applies the chosen colour to
        /// SeriesData, the series line, its Y axis and the cell background.
        /// </summary>
        private void HandleColorCellClick(int rowIndex, int columnIndex)
        {
            // In case of color cell clicked
            if (columnIndex == seriesDataGrid.Columns["ColorC"].Index)
            {
                string GUIDs = Convert.ToString(seriesDataGrid.Rows[rowIndex].Cells["GUIDC"].Value);
                Color c = SeriesData.GetColor(GUIDs);
                // The dialog starts from the series' current colour.
                var colorDialog = new ColorDialog() { Color = c };
                if (colorDialog.ShowDialog(this) == DialogResult.OK)
                {
                    c = colorDialog.Color;
                    SeriesData.SetColor(GUIDs, c);
                    SetLineColor(GUIDs, c);
                    int nIndex = GetAssignYAxisIndex(mainChart, GUIDs);
                    // An index below 0 means the series has no Y axis assigned, and then the axis
                    // colour is left unchanged.
                    if (nIndex >= 0)
                    {
                        // The axis and the cell get the adapted colour, while SeriesData and the
                        // line keep the exact colour that was chosen.
                        mainChart.ViewXY.YAxes[nIndex].AxisColor = AdaptColorToBackground(c);
                    }

                    if (seriesDataGrid.Rows[rowIndex].Cells["ColorC"].Style.BackColor != AdaptColorToBackground(c))
                    {
                        seriesDataGrid.Rows[rowIndex].Cells["ColorC"].Style.BackColor = AdaptColorToBackground(c);
                    }
                }
            }

            // Runs for any column and even when the dialog is cancelled.
            BeginChartUpdate();
            UpdateCursorDisplay(-1); // this refresh bottom grid markers areas/sizes
            EndChartUpdate();

        }

        /// <summary>
        /// Swaps a colour that would be invisible on the current background. On a white background,
        /// White becomes Black; otherwise Black becomes White. All other colours pass through
        /// unchanged.
        /// </summary>
        private Color AdaptColorToBackground(Color color)
        {
            Color adapted = color;
            // The setting defaults to "True", so a missing setting counts as a white background.
            if (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("WhiteBackground", bool.TrueString).settingValue == bool.TrueString)
            {
                if (adapted == Color.White)
                {
                    adapted = Color.Black;
                }
            }
            else if (adapted == Color.Black)
            {
                adapted = Color.White;
            }

            return adapted;
        }
        /// <summary>
        /// Applies SeriesData visibility to both charts and re-places the Y axes, with both charts
        /// held for one redraw.
        /// </summary>
        public void RegenChartSeriesAndAxesVisibility_WithChartUpdate()
        {
            BeginChartUpdate();
            BeginOverviewUpdate();

            // Syncing is done before the axes are re-placed, so the placement sees the final set
            // of visible axes.
            SyncSeriesAndAxisVisibility();
            // this allow cursor disposition and adapts colors respect to white background

            FixYAxesPositionMainChart_WithoutMainChartUpdate();

            UpdateCursorDisplay(-1); // this refresh bottom grid markers areas/sizes
            EndChartUpdate();
            EndOverviewUpdate();
        }

        /// <summary>
        /// Compares each series and Y axis on the charts with SeriesData and changes only those
        /// that differ.
        /// </summary>
        private void SyncSeriesAndAxisVisibility()
        {
            // Every grid row is checked, including rows hidden from the grid.
            for (int row = 0; row < seriesDataGrid.Rows.Count; row++)
            {
                string GUIDs = Convert.ToString(seriesDataGrid.Rows[row].Cells["GUIDC"].Value);
                if (GUIDs != "")
                {
                    // Only the main chart's state is compared, but both charts are set when it
                    // differs.
                    if (GetSeriesVisible(mainChart, GUIDs) != SeriesData.GetSeriesVisible(GUIDs))
                    {
                        ResetActiveSegment();
                        SetSeriesVisible(mainChart, GUIDs, SeriesData.GetSeriesVisible(GUIDs));
                        SetSeriesVisible(overviewChart, GUIDs, SeriesData.GetSeriesVisible(GUIDs));
                    }

                    int nIndexYAxis = GetAssignYAxisIndex(mainChart, GUIDs);
                    if (nIndexYAxis >= 0)
                    {
                        // An axis is shown only if both its axis flag and its series are visible,
                        // so a hidden series never leaves a visible axis.
                        if (mainChart.ViewXY.YAxes[nIndexYAxis].Visible != (SeriesData.GetAxisVisible(GUIDs) && SeriesData.GetSeriesVisible(GUIDs)))
                        {
                            ResetActiveSegment();
                            mainChart.ViewXY.YAxes[nIndexYAxis].Visible = SeriesData.GetAxisVisible(GUIDs) && SeriesData.GetSeriesVisible(GUIDs);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Each single cell edit goes through ApplyGridCellEdit, the same routine the Min/Max batch
        /// path calls directly.
        /// </summary>
        private void OnCellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            ApplyGridCellEdit(e.RowIndex, e.ColumnIndex);
        }
    }
}
