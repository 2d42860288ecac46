/*
 * Exports the chart's visible main-side series to a semicolon-separated CSV file, and keeps a
 * quick-properties panel in step with the rows selected in the series grid. ExportCsv takes its X
 * samples from the first managed, visible main-side series and keeps only those inside the main X
 * axis range. It writes one row per kept sample, holding each matching series' Y value solved at
 * that X. CercaTesto walks the grid cell by cell from the current cell to find matching text. The
 * selection handler summarizes the selected rows into the panel, and the panel's change handlers
 * write edits back to the grid and to SeriesData; the panel's events are unhooked while it is
 * filled so that filling it does not echo back as edits.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

using Microsoft.VisualBasic;
using LightningChartLib.WinForms.Charting;
using LightningChartLib.WinForms.Charting.Axes;
using LightningChartLib.WinForms.Charting.SeriesXY;
using DevComponents.DotNetBar.SuperGrid;
using DevComponents.DotNetBar.Controls;

using ElneTix;

namespace ZentaRio
{
    public partial class ELVENOChart : UserControl
    {
        #region "Come Interfaccia"
        /// <summary>
        /// Returns Cancel when no series qualifies or the save dialog is dismissed, Ok after the
        /// file is written, and No when any step throws. With silenzioso true, no message box,
        /// dialog or progress form is shown, so Out_CSV must then already be filled to avoid the
        /// save dialog.
        /// </summary>
        private MsgBoxResult ExportCsv(bool assoluto, string Out_CSV, bool silenzioso)
        {
            string[] nome = null;
            string GUID_xcandida = "";
            double[] XValues = new double[0];
            // The X values of the first series that is managed, visible and on the MAIN side
            // become the time column for every row; all other series are only sampled at these X
            // positions.
            foreach (string dict_GUID_est in SeriesData.GetACopyOfPrivateDictionary().Keys)
            {
                if (SeriesData.GetManaged(dict_GUID_est) && SeriesData.GetSeriesVisible(dict_GUID_est) && SeriesData.GetSide(dict_GUID_est) == ElneTix.CommonEnums.SIDE.MAIN)
                {
                    GUID_xcandida = dict_GUID_est;
                    XValues = GetChartXValuesFromGUID(mainChart, dict_GUID_est);
                    break;
                }
            }
            // GUID_xcandida stays empty only when no series passed the filter, so there is nothing
            // to export.
            if (GUID_xcandida == "")
            {
                if (!silenzioso)
                {
                    ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, MsgBoxStyle.OkOnly, (short)55,
							nome);
                }
                return MsgBoxResult.Cancel;
            }
            if (Out_CSV == "")
            {
                // The default file name is the chart's name without extension, upper-cased. Its
                // folder comes from the chart's path, or from the last CSV folder saved in
                // settings when that path is empty.
                Out_CSV = LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(ChartName[0]).ToUpper();
                var esP = LandaVik.FileModule.GetPath(ChartName[0]);
                if (esP == "")
                {
                    esP = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CSVDirectory", "").settingValue;
                }

                if (GallaNor.DialogModule.SalvaFile(OwnerForm, ref Out_CSV, ElneTix.LanguageAndUIStaticClass.Determina_titolo_filedialog("EXPORT_CSV_TITLE", ""), Out_CSV, "CSV", "CSV (*.CSV)|*.CSV", esP, true))
                {
                    // The folder of the chosen file is stored back, so the next export without a
                    // chart path opens there.
                    ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CSVDirectory", new LandaVik.AppLevelECTSetting(LandaVik.FileModule.GetPath(Out_CSV)));
                } else
                {
                    return MsgBoxResult.Cancel;
                }
            }
            // FBusy stays null in silent mode; every later use of it is guarded by the same
            // silenzioso check.
            IxneLor.BarForm FBusy = null;
            if (!silenzioso)
            {
                FBusy = new IxneLor.BarForm("");
                FBusy.Show();
            }
            try
            {
                // Formatting 1.2 with the current culture and taking its second character yields
                // the culture's decimal separator, for example "." for "1.2" or "," for "1,2". It
                // is used for every number written below.
                string localnum = 1.2.ToString().Substring(1, 1);
                char separator = ';';
                char puls = ' ';
                int i = 0;
                int iL = 0;
                int rig_dispname = 0;
                int rig_factname = 0;
                int rig_devname = 0;
                int rig_devdsc = 0;
                int rig_unit = 0;
                int id_time_line = 0;

                // A missing or unparsable setting leaves DiClientCSVExtendedChannelProperties
                // false, which selects the plain layout.
                bool.TryParse(ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CSVExtendedChannelProperties", bool.FalseString).settingValue, out bool DiClientCSVExtendedChannelProperties);
                if (DiClientCSVExtendedChannelProperties)
                {
                    // Trace of the extended layout: rows 0 and 1 hold #publisher and #date, rows 2
                    // to 6 hold display name, factory name, device name, device description and
                    // unit, and id_time_line ends as 7. Without extended properties, iL and
                    // id_time_line stay 0, so the header is row 0.
                    iL++;
                    iL++;
                    rig_dispname = iL++;
                    rig_factname = iL++;
                    rig_devname = iL++;
                    rig_devdsc = iL++;
                    rig_unit = iL++;
                    id_time_line = iL;
                }
                // Sized for every X sample plus the header rows; rows for samples outside the axis
                // range are never filled and are cut off by the resize at the end.
                string[] S_Out = new string[XValues.Length + 1 + iL];

                if (DiClientCSVExtendedChannelProperties)
                {
                    String Data_Primo_Campione = "";

                    // Finds the first X inside the visible axis range and stamps it as the file's
                    // #date. If no sample is in range, the date stays empty.
                    for (int idChart = 0; idChart < XValues.Length; idChart++)
                    {
                        double x_ = XValues[idChart];
                        if (x_ >= mainChart.ViewXY.XAxes[0].Minimum && x_ <= mainChart.ViewXY.XAxes[0].Maximum)
                        {
                            if (assoluto)
                            {
                                // In absolute mode X is treated as seconds on the axis's date
                                // scale. The offset from the part start is measured against the
                                // overview chart's axis and then added to DataInizioParte.
                                TimeSpan AX_dall_Inizio = TimeSpan.FromSeconds(x_);
                                double DataIni_secRESPECT_Inizio_ds3 = overviewChart.ViewXY.XAxes[0].DateTimeToAxisValue(MainPart.DataInizioParte);
                                double delta_ds3 = AX_dall_Inizio.TotalSeconds - DataIni_secRESPECT_Inizio_ds3;

                                DateTime dt = MainPart.DataInizioParte.AddSeconds(delta_ds3);
                                Data_Primo_Campione = dt.ToString("yyyy/MM/dd" + " " + "HH:mm:ss.ffffff", CultureInfo.InvariantCulture);
                                break;
                            }
                            // In relative mode X is a seconds offset added directly to the part
                            // start.
                            Data_Primo_Campione = (MainPart.DataInizioParte.AddSeconds(x_)).ToString("yyyy/MM/dd" + " " + "HH:mm:ss.ffffff", CultureInfo.InvariantCulture);
                            break;
                        }
                    }

                    puls = ' ';
                    S_Out[0] = "#publisher " + separator.ToString() + "ECT";
                    i++;
                    S_Out[1] = "#date " + separator.ToString() + Data_Primo_Campione;
                    // i counts the rows already filled; after the seven header rows it equals
                    // id_time_line, so the first data row lands just after the "Time" line.
                    i++;

                    S_Out[rig_dispname] = "#displayname" + puls;
                    i++;
                    S_Out[rig_factname] = "#factoryname" + puls;
                    i++;
                    S_Out[rig_devname] = "#devicename" + puls;
                    i++;
                    S_Out[rig_devdsc] = "#devicedescription" + puls;
                    i++;
                    S_Out[rig_unit] = "#unit" + puls;
                    i++;
                } else
                {
                    puls = ' ';
                }

                // The column header row starts with "Time"; channel names are appended to it in
                // the loop below.
                S_Out[id_time_line] = "Time" + separator.ToString();

                if (DiClientCSVExtendedChannelProperties)
                {
                    // Each extended row gets an empty first cell so its channel values line up
                    // under the channel columns, after the Time column.
                    S_Out[rig_dispname] += " " + separator.ToString();
                    S_Out[rig_factname] += " " + separator.ToString();
                    S_Out[rig_devname] += " " + separator.ToString();
                    S_Out[rig_devdsc] += " " + separator.ToString();
                    S_Out[rig_unit] += " " + separator.ToString();
                }

                string _headValue;
                // Chooses which name heads each column: "FactoryName" prefers the factory name,
                // and any other value prefers the display name. Either choice falls back to the
                // other name when the preferred one is empty.
                _headValue = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CSVHeaderFieldName", "DisplayName").settingValue;

                // Header columns and data columns line up only while each copy of the dictionary
                // enumerates its keys in the same order and the same filter selects the same
                // series in each pass.
                foreach (string dict_GUID_outer in SeriesData.GetACopyOfPrivateDictionary().Keys)
                {
                    if (SeriesData.GetManaged(dict_GUID_outer) && SeriesData.GetSeriesVisible(dict_GUID_outer) && SeriesData.GetSide(dict_GUID_outer) == ElneTix.CommonEnums.SIDE.MAIN)
                    {
                        string tempString = "";

						if (_headValue == "FactoryName")
						{
							tempString = SeriesData.GetChannelFactoryName(dict_GUID_outer);
							if (tempString == "") tempString = SeriesData.GetChannelDisplayName(dict_GUID_outer);
                        } else //use DisplayName
                        {
                            tempString = SeriesData.GetChannelDisplayName(dict_GUID_outer);
							if (tempString == "") tempString = SeriesData.GetChannelFactoryName(dict_GUID_outer);
                        }

                        S_Out[iL] += tempString + separator.ToString();
                        if (DiClientCSVExtendedChannelProperties)
                        {
                            S_Out[rig_dispname] += " " + SeriesData.GetChannelDisplayName(dict_GUID_outer) + separator.ToString();
                            S_Out[rig_factname] += " " + SeriesData.GetChannelFactoryName(dict_GUID_outer) + separator.ToString();
                            // Separators inside device name, device description and unit are
                            // replaced with spaces so that these values do not split into extra
                            // columns.
                            S_Out[rig_devname] += " " + SeriesData.GetDeviceName(dict_GUID_outer).Replace(separator, ' ') + separator.ToString();
                            S_Out[rig_devdsc] += " " + SeriesData.GetIDSymbol(dict_GUID_outer).Replace(separator, ' ') + separator.ToString();
                            S_Out[rig_unit] += " " + SeriesData.GetUnit(dict_GUID_outer).Replace(separator, ' ') + separator.ToString();
                        }
                    }
                }

                // Trim removes the trailing separator left by the last append, and then the row
                // gets the leading space that every row carries.
                S_Out[iL] = puls + S_Out[iL].Trim(separator);

                if (DiClientCSVExtendedChannelProperties)
                {
                    S_Out[rig_dispname] = S_Out[rig_dispname].Trim(separator);
                    S_Out[rig_factname] = S_Out[rig_factname].Trim(separator);
                    S_Out[rig_devname] = S_Out[rig_devname].Trim(separator);
                    S_Out[rig_devdsc] = S_Out[rig_devdsc].Trim(separator);
                    S_Out[rig_unit] = S_Out[rig_unit].Trim(separator);
                }

                if (!silenzioso)
                {
                    // The progress maximum counts all X samples, including those outside the axis
                    // range that are skipped.
                    FBusy.SetMax(XValues.Length, false);
                    FBusy.UpdateNumber(0, -1);
                    FBusy.Refresh();
                    Application.DoEvents();
                }

                for (int idChart = 0; idChart < XValues.Length; idChart++)
                {
                    double x_ = XValues[idChart];
                    // Both axis limits are inclusive; samples outside the currently shown X range
                    // produce no row.
                    if (x_ >= mainChart.ViewXY.XAxes[0].Minimum && x_ <= mainChart.ViewXY.XAxes[0].Maximum)
                    {
                        i++;

                        // Scrivo 1 x della banda in una riga del file CSV
                        if (assoluto)
                        {
                            // Example of the absolute stamp: a relative offset of 12.25 s gives
                            // milli 0.25, so 12 whole seconds are added to DataInizioParte and
                            // formatted to the second. The fraction is then appended as ".25".
                            double DataIni_sec = mainChart.ViewXY.XAxes[0].DateTimeToAxisValue(MainPart.DataInizioParte);

                            double DataIni_secRESPECT_Inizio = x_ - DataIni_sec;
                            double milli = DataIni_secRESPECT_Inizio % 1;
                            TimeSpan AX_dall_Inizio = TimeSpan.FromSeconds(DataIni_secRESPECT_Inizio - milli);
							
							DateTime dt = MainPart.DataInizioParte.AddSeconds(AX_dall_Inizio.TotalSeconds);
							
							String Data_Primo_Campione = dt.ToString("yyyy/MM/dd" + " " + "HH:mm:ss", CultureInfo.InvariantCulture);
							
                            String Mill = "";
                            if (milli > 0)
                            {
                                // The fraction's digits are taken from its text form by dropping
                                // the leading "0." or "0,", so the result works in either culture.
                                Mill = milli.ToString().Replace("0." , "").Replace("0," , "");
								// When the fraction has more digits than tolleranzaTempiCifre, it
								// is cut to its first six characters.
								if (Mill.Length > ElneTix.TimeAndFrequencyStaticClass.tolleranzaTempiCifre) Mill = Mill.Substring(0, 6);
								Data_Primo_Campione += "." + Mill;
							}
							S_Out[i] += Data_Primo_Campione + separator.ToString();
						} else
						{
                            // In relative mode the raw X value is written with
                            // tolleranzaTempiCifre digits and the decimal separator found above.
                            S_Out[i] += LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(x_, ElneTix.TimeAndFrequencyStaticClass.tolleranzaTempiCifre, localnum) + separator.ToString();
                        }

                        foreach (string dict_GUID_outer in SeriesData.GetACopyOfPrivateDictionary().Keys)
                        {
                            if (SeriesData.GetManaged(dict_GUID_outer) && SeriesData.GetSeriesVisible(dict_GUID_outer) && SeriesData.GetSide(dict_GUID_outer) == ElneTix.CommonEnums.SIDE.MAIN)
                            {
                                double VY_interpoled;
                                // Each series' Y value is solved at this row's X. A result that
                                // MDFUtility.HasValue rejects is written as 0 so that the row
                                // keeps one cell per column.
                                TrySolveYValue(dict_GUID_outer, XValues[idChart], out VY_interpoled);
                                if (!ElneTix.MDFUtility.HasValue(VY_interpoled)) VY_interpoled = 0.0;

                                S_Out[i] += LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(VY_interpoled, (short)6, localnum) + separator.ToString();
                            }
                        }
                        // The same trim and leading space as the header rows.
                        S_Out[i] = puls + S_Out[i].Trim(separator);

                        // The progress form refreshes only on every thousandth sample index (0,
                        // 1000, 2000, ...), which limits UI work on long series.
                        if (!silenzioso && idChart % 1000 == 0)
                        {
                            FBusy.UpdateNumber(idChart, -1);
                        }
                    }
                }
                if (!silenzioso)
                {
                    FBusy.UpdateNumber(XValues.Length, -1);
                }
                // Trims the array to the rows actually filled. Example: 7 header rows and 100
                // in-range samples give i = 107 and 108 lines written.
                Array.Resize<string>(ref S_Out, i + 1);
                // Written as UTF-8 via Encoding.UTF8, which places a byte order mark at the start
                // of the file.
                File.WriteAllLines(Out_CSV, S_Out, Encoding.UTF8);
                if (!silenzioso)
                {
                    FBusy.Close();
                    FBusy.Dispose();
                }
                return MsgBoxResult.Ok;
            } catch (Exception eXP)
            {
                GallaNor.CommonModuleAC.SuperDebugPrint(eXP.Message);
                if (!silenzioso)
                {
                    FBusy.Close();
                    FBusy.Dispose();
                }
                if (!silenzioso)
                {
                    MessageBox.Show(eXP.Message);
                }
                return MsgBoxResult.No;
            }
        }


        #endregion
        #region "Gestioni di varie azioni sub Chart"
        private void OnSearchKeyDown(object sender, KeyEventArgs e)
        {
            // Enter in the search box starts the search from the current grid cell.
            if (e.KeyCode == Keys.Return)
            {
                CercaTesto();
            }
        }
        public void CercaTesto()
        {
            // An empty grid returns at once. Otherwise the current cell, when present, becomes the
            // start point stored in channelVisibleCount (row) and channelSelectedCount (column).
            if (seriesDataGrid.Rows.Count == 0) return;
            if (seriesDataGrid.CurrentCell != null)
            {
                channelVisibleCount = seriesDataGrid.CurrentCell.RowIndex;
                channelSelectedCount = seriesDataGrid.CurrentCell.ColumnIndex;
            }
            string SearchString = SearchTextBox.Text;
            bool found = false;
            //it goes throu all rows and all columns
            int r = channelVisibleCount - 1;
            // Runs one pass more than the row count so the scan can wrap past the last row back to
            // the start row. Rows are read row-major, and rows after the first start at column 0.
            for (int rCnt = 0; rCnt <= seriesDataGrid.Rows.Count; rCnt++)
            {
                r++;
                if (r == seriesDataGrid.Rows.Count)
                {
                    r = 0;
                    channelSelectedCount = 0;
                }

                // Starts one column before the stored column because c is incremented before use;
                // on the start row this makes the first checked cell the current one, which the
                // test below skips.
                int c = channelSelectedCount - 1;
                for (int cCnt = 0; cCnt < seriesDataGrid.Columns.Count; cCnt++)
                {
                    c++;
                    if (c == seriesDataGrid.Columns.Count)
                    {
                        c = 0;
                        r++;
                        if (r == seriesDataGrid.Rows.Count)
                        {
                            r = 0;
                        }
                    }

                    //all rows are browed, excepted current cell (if all cells are equal it will select the first)
                    if (r != channelVisibleCount || c != channelSelectedCount)
                    {
                        // Hidden rows and hidden columns are skipped, and only plain
                        // DataGridViewTextBoxCell cells are compared. The comparison uses
                        // upper-cased cell text and search text through
                        // LandaVik.StringModule.Likely; a null cell value is first turned into a
                        // string by StringaNonNull.
                        if (seriesDataGrid.Rows[r].Visible && seriesDataGrid.Columns[c].Visible)
                        {
                            string cName = seriesDataGrid.Columns[c].Name;
                            if (seriesDataGrid.Rows[r].Cells[c].GetType() == typeof(DataGridViewTextBoxCell) && LandaVik.StringModule.Likely((LandaVik.StringModule.StringaNonNull((seriesDataGrid.Rows[r].Cells[c].Value))).ToUpper(), SearchString.ToUpper()))
                            {
                                SearchString.ToUpper();
                                found = true;
                                // Selecting the match also scrolls its row to the top. The match's
                                // row and column are stored so that the next search continues
                                // after it.
                                seriesDataGrid.CurrentCell = seriesDataGrid.Rows[r].Cells[cName];
                                //clear the selection and move the first row of the found cell to the top of the DataGridView
                                seriesDataGrid.FirstDisplayedScrollingRowIndex = r;
                                //update the index of the cell
                                channelVisibleCount = r;
                                channelSelectedCount = c;
                                break;
                            }
                        }
                    }
                    //end of columns
                    if (c == (seriesDataGrid.Columns.Count - 1))
                    {
                        // Leaves the column loop at the last column so the outer loop moves on to
                        // the next row.
                        break;
                    }
                }
                if (found)
                {
                    break;
                }
                // After the first row, later rows are scanned from column 0.
                channelSelectedCount = 0;
            }
        }

        #endregion
        #region "Quick Property Sub Controll"
        private void OnSeriesSelectionChanged(object sender, EventArgs e)
        {
            this.SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
        }
        /// <summary>
        /// Fills the quick-properties panel from the selected visible rows. Events are unhooked
        /// first so that setting panel values does not fire the change handlers below and write
        /// back into the grid.
        /// </summary>
        public void SeriesDataGrid_SelectionChanged_ForQuickGrid_Code()
        {
            DisableQuickPropertiesEvents();
            List<int> indexList = GetSelectedVisibleRowIndices().ToList();
            if (indexList.Count > 0)
            {
                int visibilityCount_true = 0;
                int visibilityCount_false = 0;
                int axisVisibilityCount_true = 0;
                int axisVisibilityCount_false = 0;
                // Each set collects the distinct values among the selected rows. One distinct
                // value is shown in the panel, and several values clear the field to show a mixed
                // selection.
                HashSet<double> minimumValues = new HashSet<double>();
                HashSet<double> maximumValues = new HashSet<double>();
                HashSet<int> segmentValues = new HashSet<int>();
                HashSet<string> formatValues = new HashSet<string>();
                HashSet<int> thicknessValues = new HashSet<int>();
                HashSet<int> lineTypeValues = new HashSet<int>();
                for (int i = 0; i < indexList.Count; i++)
                {
                    DataGridViewRow row = seriesDataGrid.Rows[indexList[i]];
                    if (row.Visible)
                    {
                        // The cast expects a boxed bool in VisibleC and AxisIsVisibleC for every
                        // counted row.
                        if ((bool)row.Cells["VisibleC"].Value)
                        {
                            visibilityCount_true++;
                        } else
                        {
                            visibilityCount_false++;
                        }

                        if ((bool)row.Cells["AxisIsVisibleC"].Value)
                        {
                            axisVisibilityCount_true++;
                        } else
                        {
                            axisVisibilityCount_false++;
                        }

                        minimumValues.Add(ToDoubleValue(row.Cells["MinimumC"].Value));
                        maximumValues.Add(ToDoubleValue(row.Cells["MaximumC"].Value));
                        segmentValues.Add(Convert.ToInt32(row.Cells["SegmentC"].Value));
                        formatValues.Add(Convert.ToString(row.Cells["FormatC"].Value));
                        thicknessValues.Add(Convert.ToInt32(row.Cells["ThicknessC"].Value));

                        // The line type is stored as the position of the cell's text among the
                        // combo's items, or -1 when the text matches no item.
                        string rowLineTypeString = Convert.ToString(row.Cells["LineTypeC"].Value);
                        int rowLineTypeIndex = -1;
                        DataGridViewComboBoxCell cell = (DataGridViewComboBoxCell)row.Cells["LineTypeC"];
                        for (int j = 0; j < cell.Items.Count; j++)
                        {
                            if (cell.Items[j].ToString() == rowLineTypeString)
                            {
                                rowLineTypeIndex = j;
                                break;
                            }
                        }
                        lineTypeValues.Add(rowLineTypeIndex);
                    }
                }

                // Mixed on and off states give Indeterminate; when no row was counted, both
                // counters are zero and the result is Unchecked.
                if (visibilityCount_true > 0 && visibilityCount_false > 0)
                {
                    channelProperties.ChannelVisibility = CheckState.Indeterminate;
                } else if (visibilityCount_true > 0)
                {
                    channelProperties.ChannelVisibility = CheckState.Checked;
                } else
                {
                    channelProperties.ChannelVisibility = CheckState.Unchecked;
                }
                if (axisVisibilityCount_true > 0 && axisVisibilityCount_false > 0)
                {
                    channelProperties.AxisVisibility = CheckState.Indeterminate;
                } else if (axisVisibilityCount_true > 0)
                {
                    channelProperties.AxisVisibility = CheckState.Checked;
                } else
                {
                    channelProperties.AxisVisibility = CheckState.Unchecked;
                }

                if (formatValues.Count == 1)
                {
                    channelProperties.Format = formatValues.ElementAt(0);
                } else
                {
                    channelProperties.FormatClear();
                }
                // DisplayFormat receives a format even when the selection is mixed; it is the
                // first one the set yields.
                if (formatValues.Count > 0)
                {
                    channelProperties.DisplayFormat(formatValues.ElementAt(0));
                }

                if (minimumValues.Count == 1)
                {
                    // Minimum and maximum are shown with 6 digits and a fixed "." separator,
                    // regardless of culture.
                    channelProperties.MinimumString = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(minimumValues.ElementAt(0), (short)6, ".");
                } else
                {
                    channelProperties.MinimumClear();
                }
                if (maximumValues.Count == 1)
                {
                    channelProperties.MaximumString = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(maximumValues.ElementAt(0), (short)6, ".");
                } else
                {
                    channelProperties.MaximumClear();
                }

                if (segmentValues.Count == 1)
                {
                    channelProperties.SegmentValue = segmentValues.ElementAt(0);
                } else
                {
                    channelProperties.SegmentClear();
                }
                if (thicknessValues.Count == 1)
                {
                    channelProperties.LineThicknessValue = thicknessValues.ElementAt(0);
                } else
                {
                    channelProperties.LineThicknessClear();
                }
                if (lineTypeValues.Count == 1)
                {
                    channelProperties.LineTypeIndex = lineTypeValues.ElementAt(0);
                } else
                {
                    channelProperties.LineTypeClear();
                }
                // The panel is shown only while at least one selected visible row exists.
                channelProperties.SetOverallVisibility(true);
            } else
            {
                channelProperties.SetOverallVisibility(false);
            }
            EnableQuickPropertiesEvents();
        }
        /// <summary>
        /// Disables the panel and removes each change handler. It must be paired with one later
        /// EnableQuickPropertiesEvents call, or a handler is added twice and fires twice per
        /// change.
        /// </summary>
        public void DisableQuickPropertiesEvents()
        {
            channelProperties.Enabled = false;
            channelProperties.Public_ChannelVisibilityValue_CheckedChanged -= OnChannelVisibilityChanged;
            channelProperties.Public_AxisVisibilityValue_CheckedChanged -= OnAxisVisibilityChanged;
            channelProperties.Public_MinimumValue_ValueChanged -= OnMinimumChanged;
            channelProperties.Public_MaximumValue_ValueChanged -= OnMaximumChanged;
            channelProperties.Public_FormatValue_TextChanged -= OnFormatChanged;
            channelProperties.Public_SegmentValue_SelectedIndexChanged -= OnSegmentChanged;
            channelProperties.Public_LineThicknessValue_SelectedIndexChanged -= OnLineThicknessChanged;
            channelProperties.Public_LineTypeValue_SelectedIndexChanged -= OnLineTypeChanged;
        }
        public void EnableQuickPropertiesEvents()
        {
            channelProperties.Public_ChannelVisibilityValue_CheckedChanged += OnChannelVisibilityChanged;
            channelProperties.Public_AxisVisibilityValue_CheckedChanged += OnAxisVisibilityChanged;
            channelProperties.Public_MinimumValue_ValueChanged += OnMinimumChanged;
            channelProperties.Public_MaximumValue_ValueChanged += OnMaximumChanged;
            channelProperties.Public_FormatValue_TextChanged += OnFormatChanged;
            channelProperties.Public_SegmentValue_SelectedIndexChanged += OnSegmentChanged;
            channelProperties.Public_LineThicknessValue_SelectedIndexChanged += OnLineThicknessChanged;
            channelProperties.Public_LineTypeValue_SelectedIndexChanged += OnLineTypeChanged;
            // The panel is re-enabled only if any grid row is selected.
            channelProperties.Enabled = seriesDataGrid.SelectedRows.Count > 0;
        }

        /// <summary>
        /// Runs an action only on a change of state: ifValTruAction when v turns true,
        /// ifValFalAction when it turns false, and it updates lastCheckValue to match. Repeating
        /// the same value does nothing.
        /// </summary>
        private void ApplyStateTransition(bool v, Action ifValTruAction, Action ifValFalAction, ref bool lastCheckValue)
        {
            if (v && !lastCheckValue)
            {
                ifValTruAction.Invoke();
                lastCheckValue = true;
            } else if (!v && lastCheckValue)
            {
                ifValFalAction.Invoke();
                lastCheckValue = false;
            }
        }
        private void OnChannelVisibilityChanged(object sender, EventArgs e)
        {
            // Indeterminate appears only when the panel shows a mixed selection, so it carries no
            // value to apply.
            if (channelProperties.ChannelVisibility == CheckState.Indeterminate)
            {
                return;
            }
            // Grid events are locked and chart updates are batched until the end, so the per-row
            // cell writes do not each trigger grid handlers or chart redraws.
            LockSeriesDataGridEvents(true);
            BeginChartUpdate();
            ResetActiveSegment();
            if (channelProperties.ChannelVisibility == CheckState.Checked)
            {
                foreach (DataGridViewRow row in seriesDataGrid.SelectedRows)
                {
                    if (row.Visible)
                    {
                        row.Cells["VisibleC"].Value = true;
                    }
                }
            } else if (channelProperties.ChannelVisibility == CheckState.Unchecked)
            {
                foreach (DataGridViewRow row in seriesDataGrid.SelectedRows)
                {
                    if (row.Visible)
                    {
                        row.Cells["VisibleC"].Value = false;
                    }
                }
            }
            // A second pass pushes the new cell values into SeriesData for each selected visible
            // row.
            foreach (DataGridViewRow row in seriesDataGrid.SelectedRows)
            {
                if (row.Visible)
                {
                    string gUID = Convert.ToString(row.Cells["GUIDC"].Value);
                    bool val = Convert.ToBoolean(row.Cells["VisibleC"].Value);
                    SeriesData.SetSeriesVisible(gUID, val);
					if (val == false)
					{
						// With a compacted channel list, a hidden channel also has its row hidden
						// and deselected.
						if (ListaCanaliCompattata == true)
						{
							row.Visible = false;
							row.Selected = false;
						}
					} else
					{
						// Showing a channel also marks it managed, which makes it count for the
						// chart and for ExportCsv's series filter.
						if (SeriesData.GetManaged(gUID) == false) SeriesData.SetManaged(gUID, true);
					}
				}
            }
            // After the data changes, label widths, series and axes visibility, segments, refresh
            // and cursor display are redone in turn. The sort is then restored and the panel is
            // refilled from the new grid state before grid events are unlocked.
            RecalculateLabelWidths();
            RegenChartSeriesAndAxesVisibility_WithChartUpdate();
            SetSeriesSegment();
            OnDataRefreshed();
            UpdateCursorDisplay(-1);
            EndChartUpdate();
			RestoreGridSortSettings();
            SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
            LockSeriesDataGridEvents(false);
        }
        /// <summary>
        /// Same flow as the channel visibility handler, applied to AxisIsVisibleC and
        /// SeriesData.SetAxisVisible; rows are never hidden here.
        /// </summary>
        private void OnAxisVisibilityChanged(object sender, EventArgs e)
        {
            if (channelProperties.AxisVisibility == CheckState.Indeterminate)
            {
                return;
            }
            LockSeriesDataGridEvents(true);
            BeginChartUpdate();
            ResetActiveSegment();
            if (channelProperties.AxisVisibility == CheckState.Checked)
            {
                foreach (DataGridViewRow row in seriesDataGrid.SelectedRows)
                {
                    if (row.Visible)
                    {
                        row.Cells["AxisIsVisibleC"].Value = true;
                    }
                }
            } else if (channelProperties.AxisVisibility == CheckState.Unchecked)
            {
                foreach (DataGridViewRow row in seriesDataGrid.SelectedRows)
                {
                    if (row.Visible)
                    {
                        row.Cells["AxisIsVisibleC"].Value = false;
                    }
                }
            }
            foreach (DataGridViewRow row in seriesDataGrid.SelectedRows)
            {
                if (row.Visible)
                {
                    string gUID = Convert.ToString(row.Cells["GUIDC"].Value);
                    bool val = Convert.ToBoolean(row.Cells["AxisIsVisibleC"].Value);
                    SeriesData.SetAxisVisible(gUID, val);
                }
            }
            RegenChartSeriesAndAxesVisibility_WithChartUpdate();
            SetSeriesSegment();
            OnDataRefreshed();
            UpdateCursorDisplay(-1);
            EndChartUpdate();
			RestoreGridSortSettings();
			SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
            LockSeriesDataGridEvents(false);
        }
        private void OnMinimumChanged(object sender, EventArgs e)
        {
            List<int> indexList = GetSelectedVisibleRowIndices().ToList();
            // A cleared field means a mixed selection or no input, so the panel is refilled from
            // the grid instead of writing a value. Otherwise the text is parsed by
            // ValVirgoleDouble and applied to MinimumC of the selected visible rows.
            if (!channelProperties.MinimumIsCleared())
            {
                bool errore = false;
                ApplyGridValueToSeries(indexList, "MinimumC", LandaVik.StringModule.ValVirgoleDouble(channelProperties.MinimumString, ref errore));
            } else
            {
                SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
            }
        }
        private void OnMaximumChanged(object sender, EventArgs e)
        {
            List<int> indexList = GetSelectedVisibleRowIndices().ToList();
            if (!channelProperties.MaximumIsCleared())
            {
                bool errore = false;
                // Same as the minimum handler, for MaximumC.
                ApplyGridValueToSeries(indexList, "MaximumC", LandaVik.StringModule.ValVirgoleDouble(channelProperties.MaximumString, ref errore));
            } else
            {
                SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
            }
        }
        private void OnFormatChanged(object sender, EventArgs e)
        {
            List<int> indexList = GetSelectedVisibleRowIndices().ToList();
            // A blank or whitespace-only format is not applied; the panel is refilled from the
            // grid instead.
            if (channelProperties.Format.Trim() != "")
            {
                ApplyGridValueToSeries(indexList, "FormatC", channelProperties.Format);
            } else
            {
                SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
            }
        }
        private void OnSegmentChanged(object sender, EventArgs e)
        {
            List<int> indexList = GetSelectedVisibleRowIndices().ToList();
            // -1 means the field was cleared. Only segments 1 to 5 are written to SegmentC, and
            // any other value resets the panel from the grid.
            if (channelProperties.SegmentValue == -1)
            {
                SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
            } else if (channelProperties.SegmentValue >= 1 && channelProperties.SegmentValue <= 5)
            {
                ApplyGridValueToSeries(indexList, "SegmentC", channelProperties.SegmentValue.ToString());
            } else
            {
                SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
            }
        }
        private void OnLineThicknessChanged(object sender, EventArgs e)
        {
            List<int> indexList = GetSelectedVisibleRowIndices().ToList();
            // Same rule as segments: thickness 1 to 5 is written to ThicknessC, while -1 or any
            // other value refills the panel.
            if (channelProperties.LineThicknessValue == -1)
            {
                SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
            } else if (channelProperties.LineThicknessValue >= 1 && channelProperties.LineThicknessValue <= 5)
            {
                ApplyGridValueToSeries(indexList, "ThicknessC", channelProperties.LineThicknessValue.ToString());
            } else
            {
                SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
            }
        }
        private void OnLineTypeChanged(object sender, EventArgs e)
        {
            List<int> indexList = GetSelectedVisibleRowIndices().ToList();
            // Writes the line type as its display text to LineTypeC; blank text refills the panel
            // instead.
            if (channelProperties.LineTypeText.Trim() != "")
            {
                ApplyGridValueToSeries(indexList, "LineTypeC", channelProperties.LineTypeText);
            } else
            {
                SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
            }
        }
		#endregion

	}
}
