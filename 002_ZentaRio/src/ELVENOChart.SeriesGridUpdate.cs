/*
 * Keeps a per-series table in sync with the chart's series store and runs the helpers around it.
 * The grid is rebuilt from SeriesData keyed by GUID, its columns are shown or hidden from
 * application settings and compaction flags, and its cells are painted by hand. It also starts and
 * stops a background thread that refreshes current values, and adds per-segment Y axes to a chart.
 * UpdateSeriesDataGrid and RefreshGridRowVisibility share one pattern: save and clear
 * backgroundValuesUpdater_is_active and lock grid events, change the grid, then restore sort
 * settings, unlock, and put the saved flag back.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using DevComponents.DotNetBar.SuperGrid;
using ElneTix;
using AlsaVo;
using GallaNor;
using LandaVik;
using LightningChartLib.WinForms.Charting;
using LightningChartLib.WinForms.Charting.Axes;

namespace ZentaRio
{
    public partial class ELVENOChart : UserControl
    {
        /// <summary>
        /// Appends exactly five Y axes to the chart, one for each possible segment slot, whatever
        /// SegmentCount is. Each axis has a fixed 0..1 range and no ticks, grid, labels, panning,
        /// zooming or visible colour, so it marks a segment without showing data. Nothing is
        /// cleared first, so each call adds five more axes to ViewXY.YAxes.
        /// </summary>
        private void SetDistanceBetweenEachYAxes(LightningChart BarChart1, bool visible)
        {
            // The upper bound of five is fixed; slots at or above SegmentCount are still created
            // and then parked on segment 0 and hidden.
            for (int i = 0; i < 5; i++)
            {
                AxisY yAxisLocal = new AxisY(BarChart1.ViewXY);
                yAxisLocal.Units.Text = "";

                yAxisLocal.Title.Text = "_#default@segment" + i.ToString().Trim();
                yAxisLocal.Title.Angle = 90d;
                // The 1-point font and the hidden title keep the title from taking up width beside
                // the segment.
                yAxisLocal.Title.Font = new Font("Segoe UI", 1f, FontStyle.Regular);
                yAxisLocal.Title.DistanceToAxis = 0;
                yAxisLocal.Title.VerticalAlign = YAxisTitleAlignmentVertical.Center;
                yAxisLocal.Title.DistanceToAxis = 0;
                yAxisLocal.Title.Color = AxisTitleColor();
                yAxisLocal.Title.Visible = false;
                yAxisLocal.AutoFormatLabels = false;
                yAxisLocal.AutoDivSeparationPercent = 5;
                yAxisLocal.Position = 0;
                yAxisLocal.LabelsNumberFormat = "0";
                yAxisLocal.LabelsAngle = 90;
                yAxisLocal.LabelsVisible = false;
                yAxisLocal.LabelsFont = new Font(Font.FontFamily, (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier) / fontScale, FontStyle.Regular);
                yAxisLocal.Minimum = 0;
                yAxisLocal.Maximum = 1;
                yAxisLocal.MajorDivTickStyle.Visible = false;
                yAxisLocal.MinorDivTickStyle.Visible = false;
                yAxisLocal.MajorGrid.Visible = false;
                yAxisLocal.MinorGrid.Visible = false;
                yAxisLocal.PanningEnabled = false;
                yAxisLocal.ZoomingEnabled = false;
                yAxisLocal.AxisColor = Color.Transparent;

                // Example: with SegmentCount 3, axes 0, 1 and 2 go to segments 0, 1 and 2 and
                // follow the visible flag, while axes 3 and 4 go to segment 0 and stay hidden.
                if (i < SegmentCount)
                {
                    yAxisLocal.SegmentIndex = i;

                    if (visible)
                    {
                        yAxisLocal.Visible = true;
                    }
                    else
                    {
                        yAxisLocal.Visible = false;
                    }
                }
                else
                {
                    yAxisLocal.SegmentIndex = 0;
                    yAxisLocal.Visible = false;
                }

                // The axis is added only after every property is set, so it joins the chart
                // already configured.
                BarChart1.ViewXY.YAxes.Add(yAxisLocal);
            }
        }

        private void DataGridViewX1_CellMouseClick(object sender, DataGridViewCellEventArgs e)
        {
            OpenComboBoxDropDown(e.RowIndex, e.ColumnIndex);
        }
        private void OpenComboBoxDropDown(int RowIndex, int ColumnIndex)
        {
            // A row or column index of -1 means the click landed on a header, so there is no cell
            // to edit.
            if (RowIndex == -1 || ColumnIndex == -1)
            {
                // empty zone
                return;
            }

            // For combo box columns, BeginEdit creates the editing control and the drop-down is
            // opened right away, so a single click shows the list instead of needing a second
            // click.
            if (seriesDataGrid.Columns[ColumnIndex] is System.Windows.Forms.DataGridViewComboBoxColumn)
            {
                seriesDataGrid.BeginEdit(true);
                ((ComboBox)seriesDataGrid.EditingControl).DroppedDown = true;
            }
        }

        private void OnSeriesGridCurrentCellChanged(object sender, EventArgs e)
        {
            CommitCheckBoxOrComboEdit();
        }
        /// <summary>
        /// A checkbox or combo box change stays in the editing control until it is committed.
        /// Committing as soon as the current cell changes writes the value into the cell straight
        /// away.
        /// </summary>
        private void CommitCheckBoxOrComboEdit()
        {
            if (seriesDataGrid.CurrentCell == null)
            {
                return;
            }

            try
            {
                // Only checkbox and combo columns are committed here, and only while the cell is
                // dirty; text cells keep normal editing. Any exception from the commit is
                // swallowed, so the cell change goes ahead anyway.
                if (seriesDataGrid.Columns[seriesDataGrid.CurrentCell.ColumnIndex] is System.Windows.Forms.DataGridViewCheckBoxColumn || seriesDataGrid.Columns[seriesDataGrid.CurrentCell.ColumnIndex] is System.Windows.Forms.DataGridViewComboBoxColumn)
                {
                    if (seriesDataGrid.IsCurrentCellDirty)
                    {
                        seriesDataGrid.CommitEdit(DataGridViewDataErrorContexts.Commit);
                    }
                }
            }
            catch
            {
            }
        }

        private void ELVENOChart_Load(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Starts the value-update thread only from the STILL state. Calls made while it is BOOKED
        /// or RUNNING start no second thread and just clear isRefreshPending. A closing application
        /// blocks any new start before any state is touched.
        /// </summary>
        public void StartUpdateCurrentValuesWorker(string ReasonTextForDebugPurposesOnly)
        {
            if (itIsForbiddenToStartNewUpdateCurrentValuesWorkerBecauseTheApplicationIsClosing)
            {
                return;
            }

            // The tick stamp is taken on every accepted call, including calls that find the worker
            // already active.
            lastUpdateTick = Environment.TickCount;

            // The status moves to BOOKED before the thread starts, so a second call made before
            // RunBackgroundUpdate runs sees a non-STILL status and does not start another thread.
            if (UpdateCurrentValuesWorkerStatus == (int)WORKERSTATUS.STILL)
            {
                isRefreshPending = true;

                // avvio del worker (se è già avviato non è necessario avviarlo un altra volta)
                UpdateCurrentValuesWorkerStatus = (int)WORKERSTATUS.BOOKED;
                // The exit flag must be reset before the thread starts. A value left true by an
                // earlier stop would make the new thread quit at once.
                DoExitUpdateCurrentValuesWorkerNow = false;
                updateValuesThread = new Thread(RunBackgroundUpdate);
                updateValuesThread.Start();
            }
            else
            {
                isRefreshPending = false;
            }
        }
        /// <summary>
        /// Signals a stop only when the status is RUNNING and the thread is alive. In every other
        /// case, BOOKED included, nothing is set.
        /// </summary>
        public void StopUpdateCurrentValuesWorker(string ReasonTextForDebugPurposesOnly)
        {
            if (UpdateCurrentValuesWorkerStatus == (int)WORKERSTATUS.RUNNING)
            {
                if (updateValuesThread.IsAlive)
                {
                    StopUpdateCurrentValuesWorker2();
                }
            }
        }
        /// <summary>
        /// Only raises the exit flag; it does not wait for the thread, so the thread ends whenever
        /// it next checks DoExitUpdateCurrentValuesWorkerNow.
        /// </summary>
        public void StopUpdateCurrentValuesWorker2()
        {
            DoExitUpdateCurrentValuesWorkerNow = true;
        }

        /// <summary>
        /// Re-applies column and row visibility without rewriting cell values, so it is lighter
        /// than UpdateSeriesDataGrid.
        /// </summary>
        private void RefreshGridRowVisibility()
        {
            bool sb_1;
            // The background updater flag is saved and cleared for the whole pass, so it does not
            // work on the grid while rows change, and it is restored at the end.
            sb_1 = backgroundValuesUpdater_is_active;
            backgroundValuesUpdater_is_active = false;

            seriesDataGrid.Visible = false;

            LockSeriesDataGridEvents(true);

            ApplyColumnVisibility();

            try
            {
                // The loop runs over a copy of the series dictionary, so the store can change
                // during the loop without breaking the enumeration.
                foreach (string CurrentGUID in SeriesData.GetACopyOfPrivateDictionary().Keys) // 3 April 2024
                {
                    int rowIndex = GetDataGridRowIndexFromGUID(CurrentGUID);

                    // A GUID with no row yet gets a negative index and is skipped; new rows come
                    // only from UpdateSeriesDataGrid.
                    if (rowIndex >= 0)
                    {
                        // When ListaCanaliCompattata is set, rows of hidden series are hidden too;
                        // otherwise every row is shown.
                        if (ListaCanaliCompattata)
                        {
                            seriesDataGrid.Rows[rowIndex].Visible = SeriesData.GetSeriesVisible(CurrentGUID);
                        }
                        else
                        {
                            seriesDataGrid.Rows[rowIndex].Visible = true;
                        }
                    }
                }
            }
            catch
            {
            }

            RestoreGridSortSettings();
            LockSeriesDataGridEvents(false);
            seriesDataGrid.Visible = true;

            backgroundValuesUpdater_is_active = sb_1;
        }

        /// <summary>
        /// Fills the caller's dictionary in place, mapping factory name to GUID for managed
        /// channels only.
        /// </summary>
        public void GetChannelBaseData(ref Dictionary<string, string> ChannelGUIDFromFactoryName)
        {
            string sb_GUID;
            string sb_ChannelFactoryName;

            // Any earlier content is dropped first, so the result holds only the current managed
            // channels.
            ChannelGUIDFromFactoryName.Clear();

            foreach (KeyValuePair<string, SimpleSeriesDataClass> CurrentChannelKeyValue in SeriesData.GetACopyOfPrivateDictionary()) // 3 April 2024
            {
                if (CurrentChannelKeyValue.Value.Managed)
                {
                    sb_GUID = CurrentChannelKeyValue.Key;
                    sb_ChannelFactoryName = CurrentChannelKeyValue.Value.ChannelFactoryName;

                    // Dictionary.Add throws if two managed channels share a factory name, and that
                    // exception reaches the caller.
                    ChannelGUIDFromFactoryName.Add(sb_ChannelFactoryName, sb_GUID);
                }
            }
        }

        // aggiorna la griglia dei segnali (solo visivo)
        public void UpdateSeriesDataGrid(bool hideGridDuringGridUpdate)
        {
            // Adds rows for new series and refreshes existing ones, matching rows to series by the
            // GUIDC cell. Rows for series that are gone are left in place. The stopwatch only
            // measures how long the pass takes.
            Stopwatch SBspw = new Stopwatch();
            SBspw.Start();

            bool sb_bh;

            // Same save-and-clear of the background updater flag as in RefreshGridRowVisibility,
            // restored at the end of the method.
            sb_bh = backgroundValuesUpdater_is_active;
            backgroundValuesUpdater_is_active = false;

            seriesDataGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None; // note: in this mode we do seriesDataGrid.AutoResizeColumns(System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells); at the end of this function


            if (hideGridDuringGridUpdate)
            {
                seriesDataGrid.Visible = false;
            }

            // The selection is cleared and grid events are locked before any cell is written, so
            // the writes below do not set off the grid's change handlers.
            seriesDataGrid.ClearSelection();
            LockSeriesDataGridEvents(true);

            ApplyColumnVisibility();

            // mettere tutti canali nella griglia
            // ma non vengono eliminati canali che non ci sono piu', se ci sono canali in piu' rimangono
            // se ne aggiungo di nuovi vengono aggiunti
            int SBElapsedMilliseconds = (int)SBspw.ElapsedMilliseconds;

            // The order of this array must match the integer line type in SeriesData: the stored
            // line type is used as an index into these items. For example, type 4 picks the
            // translated "LineType_Area" entry.
            string[] PossibleType = new string[8];
            PossibleType[0] = LanguageAndUIStaticClass.Tr("LineType_Line");
            PossibleType[1] = LanguageAndUIStaticClass.Tr("LineType_Line_Stairs_OV");
            PossibleType[2] = LanguageAndUIStaticClass.Tr("LineType_Line_Stairs_VO");
            PossibleType[3] = LanguageAndUIStaticClass.Tr("LineType_Line_Stairs_Midpoint");
            PossibleType[4] = LanguageAndUIStaticClass.Tr("LineType_Area");
            PossibleType[5] = LanguageAndUIStaticClass.Tr("LineType_Area_Stairs_OV");
            PossibleType[6] = LanguageAndUIStaticClass.Tr("LineType_Area_Stairs_VO");
            PossibleType[7] = LanguageAndUIStaticClass.Tr("LineType_Area_Stairs_Midpoint");

            CommonEnums.SIDE sb_Side = CommonEnums.SIDE.MAIN;

            try
            {
                bool vuoto_factoryname_channel_found = false;
                bool vuoto_displayname_channel_found = false;
                int y = 0;

                // All missing rows are added in one call, and y marks the first new one. Example:
                // 10 series and 7 rows gives y = 7 and adds 3 rows, so new GUIDs fill rows 7, 8
                // and 9 in the order they are enumerated.
                if (SeriesData.Count() - seriesDataGrid.Rows.Count > 0)
                {
                    y = seriesDataGrid.Rows.Count;
                    seriesDataGrid.Rows.Add(SeriesData.Count() - seriesDataGrid.Rows.Count);
                }

                foreach (string item_GUID in SeriesData.GetACopyOfPrivateDictionary().Keys)
                {
                    if (SeriesData.GetChannelFactoryName(item_GUID) == "")
                    {
                        vuoto_factoryname_channel_found = true;
                    }

                    sb_Side = SeriesData.GetSide(item_GUID);

                    // The row lookup goes through GUIDC, so row order does not have to match
                    // dictionary order, for example after the user sorts the grid.
                    int riga = GetDataGridRowIndexFromGUID(item_GUID);

                    DataGridViewRow sb_r;

                    // A new row takes the next free slot from y and gets the static fields: GUID,
                    // side, names, device, ID symbol, value range, sampling rate and the line-type
                    // item list.
                    if (riga<0)
                    {
                        // riga nuova
                        // riga non esiste
                        riga = y;
                        y = y + 1;

                        sb_r = seriesDataGrid.Rows[riga];

                        // The row font is the grid font divided by fontScale, so new rows use the
                        // same scaled size as the rest of the chart UI.
                        sb_r.DefaultCellStyle.Font = new System.Drawing.Font(seriesDataGrid.Font.FontFamily, (float)((float)seriesDataGrid.Font.Size / fontScale));

                        sb_r.Cells["GUIDC"].Value = item_GUID;
                        sb_r.Cells["SideC"].Value = CommonEnums.SideName(sb_Side);
                        sb_r.Cells["ChannelNameC"].Value = SeriesData.GetChannelFactoryName(item_GUID);


                        // When a series has no display name, its factory name fills the display
                        // column so the cell is never blank.
                        if (SeriesData.GetChannelDisplayName(item_GUID) != "")
                        {
                            sb_r.Cells["ChannelDisplayNameC"].Value = SeriesData.GetChannelDisplayName(item_GUID);
                        }
                        else
                        {
                            sb_r.Cells["ChannelDisplayNameC"].Value = SeriesData.GetChannelFactoryName(item_GUID);
                        }


                        sb_r.Cells["DeviceNameC"].Value = SeriesData.GetDeviceName(item_GUID);
                        sb_r.Cells["IDSymbolC"].Value = SeriesData.GetIDSymbol(item_GUID);
                        // Values are formatted with the series format and the invariant culture,
                        // so the decimal separator does not depend on the user's locale.
                        sb_r.Cells["MinimumValueC"].Value = SeriesData.GetMinimumValue(item_GUID).ToString(SeriesData.GetFormat(item_GUID), CultureInfo.InvariantCulture);
                        sb_r.Cells["MaximumValueC"].Value = SeriesData.GetMaximumValue(item_GUID).ToString(SeriesData.GetFormat(item_GUID), CultureInfo.InvariantCulture);
                        sb_r.Cells["SamplingRateC"].Value = StringModule.NUM_to_STRINGA_decimali_significativi(SeriesData.GetMaximumSamplingRate(item_GUID), TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".");

                        ((DataGridViewComboBoxCell)sb_r.Cells["LineTypeC"]).Items.Clear();
                        ((DataGridViewComboBoxCell)sb_r.Cells["LineTypeC"]).Items.AddRange(PossibleType);
                    }
                    else
                    {
                        // An existing row changes only its measured value range and sampling rate
                        // here. Each cell is written only when the new text differs, which avoids
                        // needless cell-changed work and repaints.
                        sb_r = seriesDataGrid.Rows[riga];

                        // riga esiste
                        // solo informazioni che si possono aggiornare

                        string nuovo_MinimumValueC = SeriesData.GetMinimumValue(item_GUID).ToString(SeriesData.GetFormat(item_GUID), CultureInfo.InvariantCulture);
                        if (Convert.ToString(sb_r.Cells["MinimumValueC"].Value) != nuovo_MinimumValueC)
                        {
                            sb_r.Cells["MinimumValueC"].Value = nuovo_MinimumValueC;
                        }

                        string nuovo_MaximumValueC = SeriesData.GetMaximumValue(item_GUID).ToString(SeriesData.GetFormat(item_GUID), CultureInfo.InvariantCulture);
                        if (Convert.ToString(sb_r.Cells["MaximumValueC"].Value) != nuovo_MaximumValueC)
                        {
                            sb_r.Cells["MaximumValueC"].Value = nuovo_MaximumValueC;
                        }

                        string nuovo_SamplingRateC = StringModule.NUM_to_STRINGA_decimali_significativi(SeriesData.GetMaximumSamplingRate(item_GUID), TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".");
                        if (Convert.ToString(sb_r.Cells["SamplingRateC"].Value) != nuovo_SamplingRateC)
                        {
                            sb_r.Cells["SamplingRateC"].Value = nuovo_SamplingRateC;
                        }
                    }

                    // The colour cell shows the series colour passed through
                    // AdaptColorToBackground, and it is written only when the adapted colour has
                    // changed.
                    System.Drawing.Color co = GetSeriesColor(mainChart, item_GUID);
                    if (sb_r.Cells["ColorC"].Style.BackColor != AdaptColorToBackground(co))
                    {
                        sb_r.Cells["ColorC"].Style.BackColor = AdaptColorToBackground(co);
                    }

                    sb_r.Cells["ManagedC"].Value = SeriesData.GetManaged(item_GUID);
                    sb_r.Cells["VisibleC"].Value = SeriesData.GetSeriesVisible(item_GUID);
                    sb_r.Cells["UnitC"].Value = SeriesData.GetUnit(item_GUID);
                    sb_r.Cells["AxisIsVisibleC"].Value = SeriesData.GetAxisVisible(item_GUID);
                    // The limit columns reuse the series number format, so a limit and a measured
                    // value can be compared as text. UpdateMinMaxCellColors relies on this.
                    sb_r.Cells["MinimumC"].Value = SeriesData.GetMinimum(item_GUID).ToString(SeriesData.GetFormat(item_GUID), CultureInfo.InvariantCulture);
                    sb_r.Cells["MaximumC"].Value = SeriesData.GetMaximum(item_GUID).ToString(SeriesData.GetFormat(item_GUID), CultureInfo.InvariantCulture);
                    sb_r.Cells["SamplingRateC"].Value = StringModule.NUM_to_STRINGA_decimali_significativi(SeriesData.GetMaximumSamplingRate(item_GUID), TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".");
                    string ax_format = SeriesData.GetFormat(item_GUID);
                    if ((string)(sb_r.Cells["FormatC"].Value) != ax_format)
                    {
                        sb_r.Cells["FormatC"].Value = ax_format;
                    }
                    sb_r.Cells["FormulaC"].Value = ReplaceChannelNamesInFormula(SeriesData.GetFormula(item_GUID));
                    // Segments are stored from zero but shown from one, so stored segment 0
                    // appears as "1".
                    sb_r.Cells["SegmentC"].Value = (SeriesData.GetSegment(item_GUID) + 1).ToString().Trim();
                    sb_r.Cells["ThicknessC"].Value = SeriesData.GetThickness(item_GUID).ToString().Trim();

                    // The line type picks its item by index from this cell's Items list. That list
                    // is filled only when the row is created, so an index outside it throws, and
                    // the catch below handles it.
                    sb_r.Cells["LineTypeC"].Value = ((DataGridViewComboBoxCell)sb_r.Cells["LineTypeC"]).Items[SeriesData.GetLineType(item_GUID)];

                    // Limit cells are coloured after MinimumC and MaximumC are written, so the
                    // colouring sees the current values.
                    UpdateMinMaxCellColors(riga, item_GUID);

                    // Row visibility uses the same rule as RefreshGridRowVisibility, so both paths
                    // leave the grid in the same state.
                    if (ListaCanaliCompattata)
                    {
                        sb_r.Visible = SeriesData.GetSeriesVisible(item_GUID);
                    }
                    else
                    {
                        sb_r.Visible = true;
                    }
                }


                // A channel with no factory name can only be told apart by its display name. That
                // column is switched on, and the setting is saved so the next
                // ApplyColumnVisibility keeps it on.
                if (vuoto_factoryname_channel_found && (seriesDataGrid.Columns["ChannelDisplayNameC"].Visible == false))
                {
                    SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Column_Visibility_ChannelDisplayNameC", new AppLevelECTSetting(true));
                    seriesDataGrid.Columns["ChannelDisplayNameC"].Visible = true;
                }

                if (vuoto_displayname_channel_found && (seriesDataGrid.Columns["ChannelNameC"].Visible == false))
                {
                    SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("Column_Visibility_ChannelNameC", new AppLevelECTSetting(true));
                    seriesDataGrid.Columns["ChannelNameC"].Visible = true;
                }
            }
            catch (Exception ex)
            {
                // On any failure the error text is shown, and the series group for the side of the
                // last series read is cleared with notifications.
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                ClearSeriesGroupWithNotifications(sb_Side, "");
            }

            // The closing steps run after both success and failure. Sorting is restored while
            // events are still locked, the lock is lifted, and then the saved column order is put
            // back.
            RestoreGridSortSettings();
            LockSeriesDataGridEvents(false);
            RestoreColumnOrder(seriesDataGrid);

            // After RestoreColumnOrder (should be valid also if there is a channel filter installed):
            seriesDataGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells);
            if (hideGridDuringGridUpdate)
            {
                seriesDataGrid.Visible = true;
            }

            backgroundValuesUpdater_is_active = sb_bh;

            SBspw.Stop();
            SBElapsedMilliseconds = (int)SBspw.ElapsedMilliseconds;
        }
        /// <summary>
        /// Draws text cells by hand. The cell text is placed at the top-left corner using the
        /// grid's normal or selection fore colour, and the default painting is cancelled.
        /// </summary>
        private void OnSeriesGridCellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            if (e.RowIndex == -1 || e.ColumnIndex == -1)
            {
                return;
            }

            // 1. se è una cella testuale
            if (((DataGridView)sender).Columns[e.ColumnIndex] is System.Windows.Forms.DataGridViewTextBoxColumn)
            {
                // draw text for readonly
                System.Drawing.Brush brush = new System.Drawing.SolidBrush(((DataGridView)sender).DefaultCellStyle.ForeColor);
                // A selected row switches to the selection fore colour. The first brush is
                // disposed before it is replaced, so neither brush is leaked.
                if (((DataGridView)sender).Rows[e.RowIndex].Selected == true)
                {
                    brush.Dispose();
                    brush = new System.Drawing.SolidBrush(((DataGridView)sender).DefaultCellStyle.SelectionForeColor);
                }

                // The background, including the selection highlight, is painted before the text,
                // so the text appears on top.
                e.PaintBackground(e.ClipBounds, true);
                e.Graphics.DrawString(Convert.ToString(e.FormattedValue), e.CellStyle.Font, brush, e.CellBounds.X, e.CellBounds.Y, System.Drawing.StringFormat.GenericDefault);
                brush.Dispose();

                // Without Handled, the grid would paint the cell's default content over the
                // hand-drawn text.
                e.Handled = true;
            }

            // 2.
            // Mantenimento altezza riga in rapporto all'altezza del testo
            // 19: valore minimo
            int newHeight = (int)(e.CellStyle.Font.Height * chartScaleMultiplier);
            // Example: a font height of 16 with chartScaleMultiplier 1.25 gives 20, above the
            // floor of 19 at a screen multiplier of 1. A height of 12 gives 15, which is raised to
            // 19.
            if (newHeight < (int)(19 * ProjectLibrary.screenBasedMultiplier))
            {
                newHeight = (int)(19 * ProjectLibrary.screenBasedMultiplier);
            }

            // The height is assigned only when it differs, because each assignment makes the grid
            // lay out and paint again.
            if (((DataGridView)sender).Rows[e.RowIndex].Height != newHeight)
            {
                ((DataGridView)sender).Rows[e.RowIndex].Height = newHeight;
            }
        }

        /// <summary>
        /// Marks MinimumC or MaximumC red when a limit cuts off measured data, and otherwise gives
        /// it the GUIDC cell's back colour.
        /// </summary>
        private void UpdateMinMaxCellColors(int rowIndex, string GUID)
        {
            // colora i basorighi delle celle se minimo e massimo segnale sono fuori i limiti del grafico
            System.Drawing.Color sb_color;

            sb_color = seriesDataGrid.Rows[rowIndex].Cells["GUIDC"].Style.BackColor;
            // Both the numeric test and the formatted-text test must pass. Example: limit 0.02
            // against a measured minimum of 0.01 with format "0.0" gives "0.0" both times, so the
            // cell stays uncoloured.
            if (SeriesData.GetMinimum(GUID) > SeriesData.GetMinimumValue(GUID))
            {
                if (SeriesData.GetMinimum(GUID).ToString(SeriesData.GetFormat(GUID), CultureInfo.InvariantCulture) != SeriesData.GetMinimumValue(GUID).ToString(SeriesData.GetFormat(GUID), CultureInfo.InvariantCulture))
                {
                    sb_color = System.Drawing.Color.Red;
                }
            }
            if (seriesDataGrid.Rows[rowIndex].Cells["MinimumC"].Style.BackColor != sb_color)
            {
                seriesDataGrid.Rows[rowIndex].Cells["MinimumC"].Style.BackColor = sb_color;
            }

            // The maximum test mirrors the minimum one: the limit must be below the measured
            // maximum and must also differ once formatted.
            sb_color = seriesDataGrid.Rows[rowIndex].Cells["GUIDC"].Style.BackColor;
            if (SeriesData.GetMaximum(GUID) < SeriesData.GetMaximumValue(GUID))
            {
                if (SeriesData.GetMaximum(GUID).ToString(SeriesData.GetFormat(GUID), CultureInfo.InvariantCulture) != SeriesData.GetMaximumValue(GUID).ToString(SeriesData.GetFormat(GUID), CultureInfo.InvariantCulture))
                {
                    sb_color = System.Drawing.Color.Red;
                }
            }
            if (seriesDataGrid.Rows[rowIndex].Cells["MaximumC"].Style.BackColor != sb_color)
            {
                seriesDataGrid.Rows[rowIndex].Cells["MaximumC"].Style.BackColor = sb_color;
            }
        }

        /// <summary>
        /// Works out each column's visibility from a stored setting string, compared with
        /// bool.TrueString, and from the chart state. Each setting has its own default when it is
        /// missing. Most detail columns also need ListaDettagliCompattata to be off.
        /// </summary>
        private void ApplyColumnVisibility()
        {
            // The side column is shown only when exactly two files are loaded. The managed column
            // is always hidden.
            seriesDataGrid.Columns["SideC"].Visible = LoadedFileCount == 2;
            seriesDataGrid.Columns["ManagedC"].Visible = false;

            // The display-name column defaults to visible, while the factory-name column defaults
            // to hidden.
            seriesDataGrid.Columns["ChannelDisplayNameC"].Visible = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_ChannelDisplayNameC", bool.TrueString).settingValue==bool.TrueString;
            seriesDataGrid.Columns["ChannelNameC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_ChannelNameC", bool.FalseString).settingValue == bool.TrueString) && !ListaDettagliCompattata;
            seriesDataGrid.Columns["DeviceNameC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_DeviceNameC", bool.FalseString).settingValue == bool.TrueString) && !ListaDettagliCompattata && chartControlMode == ChartMode.FILEMODE;
            seriesDataGrid.Columns["IDSymbolC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_IDSymbolC", bool.FalseString).settingValue == bool.TrueString) && !ListaDettagliCompattata && chartControlMode == ChartMode.FILEMODE;

            seriesDataGrid.Columns["MinimumC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_MinimumC", bool.TrueString).settingValue == bool.TrueString) && !ListaDettagliCompattata;
            seriesDataGrid.Columns["MaximumC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_MaximumC", bool.TrueString).settingValue == bool.TrueString) && !ListaDettagliCompattata;

            seriesDataGrid.Columns["MinimumValueC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_MinimumValueC", bool.TrueString).settingValue == bool.TrueString) && !ListaDettagliCompattata;
            seriesDataGrid.Columns["MaximumValueC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_MaximumValueC", bool.TrueString).settingValue == bool.TrueString) && !ListaDettagliCompattata;

            seriesDataGrid.Columns["UnitC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_UnitC", bool.TrueString).settingValue == bool.TrueString) && !ListaDettagliCompattata;
            seriesDataGrid.Columns["ColorC"].Visible = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_ColorC", bool.TrueString).settingValue == bool.TrueString; // signal color
            seriesDataGrid.Columns["ThicknessC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_ThicknessC", bool.TrueString).settingValue == bool.TrueString) && !ListaDettagliCompattata;
            seriesDataGrid.Columns["LineTypeC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_LineTypeC", bool.TrueString).settingValue == bool.TrueString) && !ListaDettagliCompattata;
            // The between-cursors columns, and Value2C below, appear only when exactly two cursors
            // are set.
            seriesDataGrid.Columns["AverageBetweenCursorsC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_AverageBetweenCursorsC", bool.TrueString).settingValue == bool.TrueString) && CursorsCount == 2 && !ListaDettagliCompattata;
            seriesDataGrid.Columns["MinimumBetweenCursorsC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_MinimumBetweenCursorsC", bool.TrueString).settingValue == bool.TrueString) && CursorsCount == 2 && !ListaDettagliCompattata;
            seriesDataGrid.Columns["MaximumBetweenCursorsC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_MaximumBetweenCursorsC", bool.TrueString).settingValue == bool.TrueString) && CursorsCount == 2 && !ListaDettagliCompattata;
            seriesDataGrid.Columns["DifferenceC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_DifferenceC", bool.TrueString).settingValue == bool.TrueString) && CursorsCount == 2 && !ListaDettagliCompattata;

            seriesDataGrid.Columns["Value2C"].Visible = CursorsCount == 2;


            // When ListaCanaliCompattata is off, the visibility checkbox column is shown whatever
            // its setting or the detail compaction says.
            seriesDataGrid.Columns["VisibleC"].Visible = ((SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_VisibleC", bool.TrueString).settingValue == bool.TrueString) && !ListaDettagliCompattata) || !ListaCanaliCompattata;

            seriesDataGrid.Columns["AxisIsVisibleC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_AxisIsVisibleC", bool.TrueString).settingValue == bool.TrueString) && !ListaDettagliCompattata;
            seriesDataGrid.Columns["SegmentC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_SegmentC", bool.TrueString).settingValue == bool.TrueString) && !ListaDettagliCompattata;

            seriesDataGrid.Columns["FormulaC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_FormulaC", bool.FalseString).settingValue == bool.TrueString) && !ListaDettagliCompattata;
            seriesDataGrid.Columns["FormatC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_FormatC", bool.FalseString).settingValue == bool.TrueString) && !ListaDettagliCompattata;
            seriesDataGrid.Columns["SamplingRateC"].Visible = (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("Column_Visibility_SamplingRateC", bool.FalseString).settingValue == bool.TrueString) && !ListaDettagliCompattata;

            // SetSplitter runs after the column set has changed.
            SetSplitter();
        }
    }
}
