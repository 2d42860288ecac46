/*
 * Wires chart event handlers on and off, refreshes axis grid-line colours and visibility, exports
 * and imports layout templates, shows the properties of the loaded files, and reacts to the panel
 * toggle and splitter buttons. Each Toggle method pairs one chart event with a boolean field, so
 * repeated attach calls never subscribe the same handler twice. Template export and import both
 * read the last used folder from the application settings and write it back. They load files
 * through LoadLayoutFile and persist the layout list with SaveLayoutList. Grid-line refreshes wrap
 * axis edits in the begin/end update calls of the chart being changed.
 */
using LandaVik;
namespace ZentaRio
{
    using System;
    using System.IO;
    using System.Windows.Forms;
    using System.Data;
    using System.Text;
    using System.Drawing;
    using System.Drawing.Imaging;
    using ElneTix;
    using LightningChartLib.WinForms.Charting;
    using LightningChartLib.WinForms.Charting.Axes;
    using LightningChartLib.WinForms.Charting.SeriesXY;
    using LightningChartLib.WinForms.Charting.Views.ViewXY;
    using LightningChartLib.WinForms.Charting.EventMarkers;

    using DevComponents.DotNetBar;
    using DevComponents.DotNetBar.SuperGrid;
    using DevComponents.DotNetBar.Controls;

    using GallaNor;
    using AlsaVo;
    using static ElneTix.CommonEnums;
    using static ElneTix.CommonStructures;
    using System.Linq;
    using ChartLayout;

    public partial class ELVENOChart : UserControl
    {

#region Chart_event_toggles

        /// <summary>
        /// Unlike the other toggles, this one works on the main chart's cursor at index 1, not on
        /// the overview chart. A second attach while cursor1MouseUpHooked is true does nothing, so
        /// the handler runs once per MouseUp however often attach is requested.
        /// </summary>
        private void ToggleCursorMouseUp(bool attach)
        {
            // Detach always runs the removal. A freshly created delegate for the same method and
            // target compares equal to the subscribed one, so it removes the existing
            // subscription.
            if (!attach)
                mainChart.ViewXY.LineSeriesCursors[1].MouseUp -= new System.Windows.Forms.MouseEventHandler(OnBottomLeftCursorMouseUp);
            else if (!cursor1MouseUpHooked)
                mainChart.ViewXY.LineSeriesCursors[1].MouseUp += new System.Windows.Forms.MouseEventHandler(OnBottomLeftCursorMouseUp);
            // The flag is written after the event change, so it records the state just requested
            // whether or not the handler was already in that state.
            cursor1MouseUpHooked = attach;
        }

        /// <summary>
        /// Double-clicks on the overview chart go to OnMouseSeek while attached.
        /// </summary>
        private void ToggleChartDoubleClick(bool attach)
        {
            if (!attach)
                overviewChart.MouseDoubleClick -= new System.Windows.Forms.MouseEventHandler(OnMouseSeek);
            else if (!chartDoubleClickAttached)
                overviewChart.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(OnMouseSeek);
            chartDoubleClickAttached = attach;
        }

        /// <summary>
        /// Key presses reach OnChartPreviewKeyDown through PreviewKeyDown while this is attached.
        /// </summary>
        private void ToggleChartPreviewKeyDown(bool attach)
        {
            if (!attach)
                overviewChart.PreviewKeyDown -= new System.Windows.Forms.PreviewKeyDownEventHandler(OnChartPreviewKeyDown);
            else if (!ChartPreviewKeyDownAttached)
                overviewChart.PreviewKeyDown += new System.Windows.Forms.PreviewKeyDownEventHandler(OnChartPreviewKeyDown);
            ChartPreviewKeyDownAttached = attach;
        }

        /// <summary>
        /// While attached, each resize of the overview chart runs OnViewChanged, the same handler
        /// used for view changes.
        /// </summary>
        private void ToggleChartResize(bool attach)
        {
            if (!attach)
                overviewChart.Resize -= new System.EventHandler(OnViewChanged);
            else if (!chartResizeAttached)
                overviewChart.Resize += new System.EventHandler(OnViewChanged);
            chartResizeAttached = attach;
        }

        /// <summary>
        /// Watches the overview chart's cursor at index 0, so the chart must already have that
        /// cursor when this runs.
        /// </summary>
        private void ToggleFirstCursorPositionChanged(bool attach)
        {
            if (!attach)
                overviewChart.ViewXY.LineSeriesCursors[0].PositionChanged -= new LineSeriesCursor.PositionChangedEventHandler(OnCursorPositionChanged);
            else if (!FirstCursorPositionAttached)
                overviewChart.ViewXY.LineSeriesCursors[0].PositionChanged += new LineSeriesCursor.PositionChangedEventHandler(OnCursorPositionChanged);
            FirstCursorPositionAttached = attach;
        }

        private void ToggleFirstCursorMouseClick(bool attach)
        {
            if (!attach)
                overviewChart.ViewXY.LineSeriesCursors[0].MouseClick -= new System.Windows.Forms.MouseEventHandler(OnFirstCursorClick);
            else if (!FirstCursorClickAttached)
                overviewChart.ViewXY.LineSeriesCursors[0].MouseClick += new System.Windows.Forms.MouseEventHandler(OnFirstCursorClick);
            FirstCursorClickAttached = attach;
        }

        /// <summary>
        /// Same pattern as the first cursor but on the cursor at index 1, which must exist in the
        /// overview chart's cursor list.
        /// </summary>
        private void ToggleSecondCursorPositionChanged(bool attach)
        {
            if (!attach)
                overviewChart.ViewXY.LineSeriesCursors[1].PositionChanged -= new LineSeriesCursor.PositionChangedEventHandler(OnSecondCursorPositionChanged);
            else if (!SecondCursorPositionAttached)
                overviewChart.ViewXY.LineSeriesCursors[1].PositionChanged += new LineSeriesCursor.PositionChangedEventHandler(OnSecondCursorPositionChanged);
            SecondCursorPositionAttached = attach;
        }

        private void ToggleSecondCursorMouseClick(bool attach)
        {
            if (!attach)
                overviewChart.ViewXY.LineSeriesCursors[1].MouseClick -= new System.Windows.Forms.MouseEventHandler(OnSecondCursorClick);
            else if (!SecondCursorClickAttached)
                overviewChart.ViewXY.LineSeriesCursors[1].MouseClick += new System.Windows.Forms.MouseEventHandler(OnSecondCursorClick);
            SecondCursorClickAttached = attach;
        }

        /// <summary>
        /// Band 0 of the overview chart is the band whose value changes go to OnBandValuesChanged.
        /// SetBandsVisible leaves this band out.
        /// </summary>
        private void ToggleFirstBandValuesChanged(bool attach)
        {
            if (!attach)
                overviewChart.ViewXY.Bands[0].ValuesChanged -= new Band.ValuesChangedEventHandler(OnBandValuesChanged);
            else if (!FirstBandValuesAttached)
                overviewChart.ViewXY.Bands[0].ValuesChanged += new Band.ValuesChangedEventHandler(OnBandValuesChanged);
            FirstBandValuesAttached = attach;
        }

        /// <summary>
        /// Clicks on overview band 0 are routed to OnZoomRangeMouse.
        /// </summary>
        private void ToggleFirstBandMouseClick(bool attach)
        {
            if (!attach)
                overviewChart.ViewXY.Bands[0].MouseClick -= new System.Windows.Forms.MouseEventHandler(OnZoomRangeMouse);
            else if (!FirstBandClickAttached)
                overviewChart.ViewXY.Bands[0].MouseClick += new System.Windows.Forms.MouseEventHandler(OnZoomRangeMouse);
            FirstBandClickAttached = attach;
        }

        /// <summary>
        /// FirstMarkerIndex is used as an index into ChartEventMarkers, so it must be a valid
        /// marker index whenever this runs, including on detach.
        /// </summary>
        private void ToggleSelectedMarkerPositionChanged(bool attach)
        {
            if (!attach)
                overviewChart.ViewXY.ChartEventMarkers[FirstMarkerIndex].PositionChanged -= new ChartEventMarker.PositionChangedEventHandler(OnEventMarkerPositionChanged);
            else if (!SelectedMarkerPositionAttached)
                overviewChart.ViewXY.ChartEventMarkers[FirstMarkerIndex].PositionChanged += new ChartEventMarker.PositionChangedEventHandler(OnEventMarkerPositionChanged);
            SelectedMarkerPositionAttached = attach;
        }

        /// <summary>
        /// Both markers send PositionChanged to the same OnEventMarkerPositionChanged handler. Each
        /// marker keeps its own flag, so one can be detached while the other stays attached.
        /// </summary>
        private void ToggleSecondMarkerPositionChanged(bool attach)
        {
            if (!attach)
                overviewChart.ViewXY.ChartEventMarkers[SecondMarkerIndex].PositionChanged -= new ChartEventMarker.PositionChangedEventHandler(OnEventMarkerPositionChanged);
            else if (!SecondMarkerPositionAttached)
                overviewChart.ViewXY.ChartEventMarkers[SecondMarkerIndex].PositionChanged += new ChartEventMarker.PositionChangedEventHandler(OnEventMarkerPositionChanged);
            SecondMarkerPositionAttached = attach;
        }

        /// <summary>
        /// Clicks on either marker go to OnZoomRangeMouseUp. SecondMarkerIndex plays the same role
        /// as FirstMarkerIndex for the second marker.
        /// </summary>
        private void ToggleSelectedMarkerMouseClick(bool attach)
        {
            if (!attach)
                overviewChart.ViewXY.ChartEventMarkers[FirstMarkerIndex].MouseClick -= new System.Windows.Forms.MouseEventHandler(OnZoomRangeMouseUp);
            else if (!SelectedMarkerClickAttached)
                overviewChart.ViewXY.ChartEventMarkers[FirstMarkerIndex].MouseClick += new System.Windows.Forms.MouseEventHandler(OnZoomRangeMouseUp);
            SelectedMarkerClickAttached = attach;
        }

        private void ToggleSecondMarkerMouseClick(bool attach)
        {
            if (!attach)
                overviewChart.ViewXY.ChartEventMarkers[SecondMarkerIndex].MouseClick -= new System.Windows.Forms.MouseEventHandler(OnZoomRangeMouseUp);
            else if (!SecondMarkerClickAttached)
                overviewChart.ViewXY.ChartEventMarkers[SecondMarkerIndex].MouseClick += new System.Windows.Forms.MouseEventHandler(OnZoomRangeMouseUp);
            SecondMarkerClickAttached = attach;
        }

        /// <summary>
        /// Shows or hides every band of the main chart, but only the overview bands from index 1
        /// up. Overview band 0 keeps its own visibility whatever is passed.
        /// </summary>
        private void SetBandsVisible(bool visible)
        {
            for (int i = 1; i < overviewChart.ViewXY.Bands.Count; i++)
            {
                overviewChart.ViewXY.Bands[i].Visible = visible;
            }
            foreach (Band band in mainChart.ViewXY.Bands)
            {
                band.Visible = visible;
            }
        }

#endregion


#region Grid_lines

        /// <summary>
        /// Both charts get the same colour and visibility rules. Each chart's edits sit inside its
        /// own begin/end pair, so each chart is updated as one batch.
        /// </summary>
        public void RegenXAxisGridLines()
        {
            BeginChartUpdate();
            foreach (AxisX axis in mainChart.ViewXY.XAxes)
            {
                ApplyXAxisGridColor(axis);
                SetXAxisGridVisibility(axis);
            }
            EndChartUpdate();
            BeginOverviewUpdate();
            foreach (AxisX axis in overviewChart.ViewXY.XAxes)
            {
                ApplyXAxisGridColor(axis);
                SetXAxisGridVisibility(axis);
            }
            EndOverviewUpdate();
        }

        /// <summary>
        /// Only the main chart's Y axes are touched, and only from index SegmentCount up. For
        /// example, with SegmentCount 3 and five Y axes, only axes 3 and 4 get the grid colour and
        /// visibility.
        /// </summary>
        public void RegenYAxesGridLines()
        {
            BeginChartUpdate();
            for (int i = 0; i < mainChart.ViewXY.YAxes.Count; i++)
            {
                if (i >= SegmentCount)
                {
                    ApplyYAxisGridColor(mainChart.ViewXY.YAxes[i]);
                    SetYAxisGridVisibility(mainChart.ViewXY.YAxes[i]);
                }
            }
            EndChartUpdate();
        }

        /// <summary>
        /// Grid lines and division ticks share AxisGridLineColor, so ticks and grid always change
        /// colour together.
        /// </summary>
        private void ApplyXAxisGridColor(AxisX axis)
        {
            axis.MinorGrid.Color = AxisGridLineColor;
            axis.MajorGrid.Color = AxisGridLineColor;
            axis.MajorDivTickStyle.Color = AxisGridLineColor;
            axis.MinorDivTickStyle.Color = AxisGridLineColor;
        }

        private void ApplyYAxisGridColor(AxisY axis)
        {
            axis.MinorGrid.Color = AxisGridLineColor;
            axis.MajorGrid.Color = AxisGridLineColor;
            axis.MajorDivTickStyle.Color = AxisGridLineColor;
            axis.MinorDivTickStyle.Color = AxisGridLineColor;
        }

        /// <summary>
        /// Minor grid lines are always hidden. Only the major grid follows ShowYAxesGridLines.
        /// </summary>
        private void SetYAxisGridVisibility(AxisY axis)
        {
            axis.MinorGrid.Visible = false;
            axis.MajorGrid.Visible = ShowYAxesGridLines;
        }

        /// <summary>
        /// Same rule as the Y axes: no minor grid, and the major grid follows ShowXAxisGridLines.
        /// </summary>
        private void SetXAxisGridVisibility(AxisX axis)
        {
            axis.MinorGrid.Visible = false;
            axis.MajorGrid.Visible = ShowXAxisGridLines;
        }

#endregion


#region Templates_and_properties

        /// <summary>
        /// The dialog is modal, so ApplyColumnVisibility runs only after it closes and the form has
        /// been disposed. Any column changes made in the dialog are then applied to the grid.
        /// </summary>
        private void OpenConfigurationForm(object sender, EventArgs e)
        {
            ConfigurationForm configurationForm = new ConfigurationForm(seriesDataGrid, ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj);
            configurationForm.ShowDialog(this);
            configurationForm.Dispose();
            ApplyColumnVisibility();
        }

        /// <summary>
        /// Writes the current layout as an XML template. If the chosen name matches a layout
        /// already listed, that entry is updated; otherwise the file is loaded as a new layout.
        /// Both paths end by saving the layout list.
        /// </summary>
        private void ExportTemplate(object sender, EventArgs e)
        {
            DataSet layout = new DataSet();
            BuildLayoutSchema(ref layout);
            int existingIndex = 0;
            // A layout must be selected in the combo box, because its text becomes the default
            // file name.
            string fileName = LayOutComboBox.SelectedItem.ToString();
            // TemplateExtension includes the dot. The bare form is used as the filter label and
            // default extension, and the dotted form in the wildcard, e.g. "ext (*.ext)|*.ext".
            string extension = TemplateExtension.Replace(".", "");
            string filter = extension + " (*" + TemplateExtension + ")|*" + TemplateExtension;
            string templateDirectory = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("TemplateDirectory", "").settingValue;
            // If the save dialog returns false nothing is written. On success fileName holds the
            // chosen full path.
            if (!GallaNor.DialogModule.SalvaFile(OwnerForm, ref fileName, ElneTix.LanguageAndUIStaticClass.Determina_titolo_filedialog("EXPORT_TEMPLATE_TITLE", ""), fileName, extension, filter, templateDirectory, true))
                return;

            // Items are searched from index 1, so existingIndex 0 means no match was found. The
            // comparison is case-insensitive and ignores folder and extension, so a chosen path
            // ending in "Brakes" plus the template extension matches the item "BRAKES".
            for (int i = 1; i < LayOutComboBox.Items.Count; i++)
            {
                if (Path.GetFileNameWithoutExtension(fileName).ToUpper() == LayOutComboBox.Items[i].ToString().ToUpper())
                {
                    existingIndex = i;
                    break;
                }
            }
            // The chosen folder is stored before writing, so the next export or import dialog
            // opens there.
            ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("TemplateDirectory", new AppLevelECTSetting(LandaVik.FileModule.GetPath(fileName)));
            // WriteSchema stores the schema inline with the data, so the file can be read back
            // with its table structure.
            layout.WriteXml(fileName, XmlWriteMode.WriteSchema);
            layout.Dispose();
            if (existingIndex > 0)
            {
                // Updates the matching snapshot in place with the new path, then persists the list
                // and stops. In this case the file is not reloaded through LoadLayoutFile.
                DataSnapshot snapshot = (DataSnapshot)snapshots[existingIndex];
                snapshot.FileName = fileName;
                snapshot.DataCopy = layout;
                snapshots[existingIndex] = snapshot;
                SaveLayoutList();
                return;
            }
            int layoutIndex = -1;
            // A new file is loaded as a layout entry. The list is saved only when loading succeeds
            // and returns a real index.
            if (LoadLayoutFile(false, fileName, ref layoutIndex, false) && layoutIndex != -1)
                SaveLayoutList();
        }

        /// <summary>
        /// Accepts project, template and catalog files. A catalog is a text file listing one layout
        /// path per line. The layout list is saved at the end even when the dialog is cancelled.
        /// </summary>
        private void ImportTemplate(object sender, EventArgs e)
        {
            string[] fileNames = new string[1];
            // The extensions are stripped of their dots here so the filter can prefix each with
            // "*.".
            string[] extensions = new string[] { ProjectExtension.Replace(".", ""), TemplateExtension.Replace(".", ""), CatalogExtension.Replace(".", "") };
            string filter = ElneTix.LanguageAndUIStaticClass.VoceDiDatabaseMenu("Interface", "LayoutTemplate", (string[])null)
                            + "|*." + extensions[0] + ";*." + extensions[1] + ";*." + extensions[2];
            string templateDirectory = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("TemplateDirectory", "").settingValue;
            if (GallaNor.DialogModule.ApriFile(OwnerForm, ref fileNames, ElneTix.LanguageAndUIStaticClass.Determina_titolo_filedialog("IMPORT_TEMPLATE_TITLE", ""), fileNames[0], TemplateExtension.Replace(".", ""), templateDirectory, filter, true))
            {
                // The folder of the first chosen file is remembered for the next dialog.
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("TemplateDirectory", new AppLevelECTSetting(LandaVik.FileModule.GetPath(fileNames[0])));
                for (int i = 0; i < fileNames.Length; i++)
                {
                    string fileName = fileNames[i];
                    // GetExtension keeps the dot, and the result is upper-cased. A file therefore
                    // matches only if the extension constants hold that same dotted upper-case
                    // form.
                    string fileExtension = Path.GetExtension(fileName).ToUpper();
                    if (fileExtension == ProjectExtension || fileExtension == TemplateExtension)
                    {
                        int layoutIndex = -1;
                        // Every project or template file is loaded, but only the last file in the
                        // selection is then selected in the UI. If that last file fails to load or
                        // gives no index, nothing is selected.
                        if (LoadLayoutFile(false, fileName, ref layoutIndex, false) && i == fileNames.Length - 1 && layoutIndex != -1)
                            SelectLayout(layoutIndex, true, true, true);
                    }
                    else if (fileExtension == CatalogExtension)
                    {
                        string[] listedFiles;
                        try
                        {
                            // Each line is taken as a file path. The load results for these paths
                            // are ignored, and none of them is selected.
                            listedFiles = File.ReadAllLines(fileName);
                        }
                        catch (Exception ex)
                        {
                            // If the list file cannot be read, the reason is shown and the
                            // remaining files are still processed, so layouts already loaded are
                            // saved at the end.
                            MessageBox.Show(OwnerForm, ex.Message);
                            continue;
                        }
                        foreach (string listedFile in listedFiles)
                        {
                            int layoutIndex = -1;
                            LoadLayoutFile(false, listedFile, ref layoutIndex, false);
                        }
                    }
                }
            }
            // Runs whether or not the dialog was confirmed, so layouts loaded above are persisted
            // even if a later catalog failed to read.
            SaveLayoutList();
        }

        /// <summary>
        /// Builds a text report for the main file and, when two files are loaded, for the compared
        /// file too. It then shows the report in an external editor and waits for it to close.
        /// </summary>
        private void ShowFileProperties(object sender, EventArgs e)
        {
            StringBuilder text = new StringBuilder();
            // With no file loaded the report is empty but is still shown.
            if (LoadedFileCount > 0)
            {
                text.Append(ElneTix.LanguageAndUIStaticClass.Tr("MainFileProperties") + "\r\n\r\n");
                AppendPartProperties(text, SIDE.MAIN, true);
            }
            if (LoadedFileCount == 2)
            {
                text.Append("\r\n\r\n");
                text.Append(ElneTix.LanguageAndUIStaticClass.Tr("ComparedFileProperties") + "\r\n\r\n");
                AppendPartProperties(text, SIDE.COMPARED, false);
            }
            // The owner form is disabled while the editor runs, so the user cannot interact with
            // it until the editor exits.
            OwnerForm.Enabled = false;
            GallaNor.EvneZa.ShowTemporaryTextContentInDefaultApplicationOrECTRTFEditorAndWaitForExit(text.ToString());
            OwnerForm.Enabled = true;
        }

        // Appends name, part, duration, channel count, MDF info and notes of one loaded file
        private void AppendPartProperties(StringBuilder text, SIDE side, bool onlyPositiveDuration)
        {
            // The SIDE value is the index into the per-part arrays (ChartName, PartIndex, Duration
            // and the MDF info), so all of them must have an entry for both sides.
            int index = (int)side;
            text.Append(ChartName[index] + "\r\n" + ElneTix.LanguageAndUIStaticClass.Tr("Part") + ":" + PartIndex[index].ToString().Trim() + "\r\n");
            // Main-file reports pass true, so a zero or negative duration is left out for the main
            // file. The compared file always gets a duration line.
            if (!onlyPositiveDuration || Duration[index] > 0d)
            {
                bool timeFlag = false;
                string durationText = ProjectLibrary.StringTimeFromSeconds(Duration[index], ref timeFlag);
                // When the formatter returns "00.", the duration is written as plain seconds with
                // significant decimals instead.
                if (durationText == "00.")
                    text.Append(ElneTix.LanguageAndUIStaticClass.Tr("Total_duration") + ":   " + LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(Duration[index], ElneTix.TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".") + " s\r\n");
                else
                    text.Append(ElneTix.LanguageAndUIStaticClass.Tr("Total_duration") + ":   " + durationText + "\r\n");
            }

            int channelCount = 0;
            // Walks a copy of the series dictionary's keys. A series counts as a channel only when
            // it is managed and belongs to this side.
            foreach (string seriesName in SeriesData.GetACopyOfPrivateDictionary().Keys)
            {
                if (SeriesData.GetManaged(seriesName) && SeriesData.GetSide(seriesName) == side)
                    channelCount++;
            }
            text.Append(ElneTix.LanguageAndUIStaticClass.Tr("Channel_Count") + ":   " + channelCount.ToString() + "\r\n\r\n");

            // MDF details are written only when that part's info was filled in. Each field goes on
            // its own translated line.
            if (PartMDFInfoParteIsFilled[index])
            {
                fileInfo info = PartMDFInfoParte[index];
                text.Append(ElneTix.LanguageAndUIStaticClass.Tr("MDFProperties") + "\r\n\r\n");
                text.Append(ElneTix.LanguageAndUIStaticClass.Tr("Part_Author") + ":   " + info.author + "\r\n");
                text.Append(ElneTix.LanguageAndUIStaticClass.Tr("Part_DateAndTime") + ":   " + info.datev + " " + info.timev + "\r\n");
                text.Append(ElneTix.LanguageAndUIStaticClass.Tr("Part_mdfFileVersion") + ":   " + info.mdfFileVersion + "\r\n");
                text.Append(ElneTix.LanguageAndUIStaticClass.Tr("Part_measurementObj") + ":   " + info.measurementObj + "\r\n");
                text.Append(ElneTix.LanguageAndUIStaticClass.Tr("Part_organization") + ":   " + info.organization + "\r\n");
                text.Append(ElneTix.LanguageAndUIStaticClass.Tr("Part_programIdentifier") + ":   " + info.programIdentifier + "\r\n");
                text.Append(ElneTix.LanguageAndUIStaticClass.Tr("Part_project") + ":   " + info.project + "\r\n");
                text.Append("\r\n");
            }
            // Notes are added only for a non-empty description.
            if (PartDescription[index] != "")
            {
                text.Append(ElneTix.LanguageAndUIStaticClass.Tr("Notes") + "\r\n\r\n");
                text.Append(PartDescription[index] + "\r\n\r\n");
            }
        }

        private void HideAll_Click(object sender, EventArgs e)
        {
        }

        private void ShowAll_Click(object sender, EventArgs e)
        {
        }

#endregion


#region Chart_basic_events

        /// <summary>
        /// Flips the channel list between expanded and compact according to its current state. It
        /// then reapplies the layout and notifies ChannelListToggled subscribers.
        /// </summary>
        private void OnChannelToggleClicked(object sender, EventArgs e)
        {
            if (ListaCanaliCompattata)
            {
                EspandiCanali();
            }
            else
            {
                CompattaCanali();
            }
            SetPropertiesChartLayout(ChannelGridAndChartSplitAutoPosition);
            if (ChannelListToggled != null)
                ChannelListToggled(this, EventArgs.Empty);
        }

        /// <summary>
        /// Same flip for the details list, but no layout pass runs before DetailsToggled is raised.
        /// </summary>
        private void OnDetailsToggleClicked(object sender, EventArgs e)
        {
            if (ListaDettagliCompattata)
            {
                EspandiDettagli();
            }
            else
            {
                CompattaDettagli();
            }
            if (DetailsToggled != null)
                DetailsToggled(this, EventArgs.Empty);
        }

        /// <summary>
        /// Switches the stored split orientation between 1 and 0. It saves the splitter distance
        /// for the orientation being left, then rebuilds the layout. The expanded-changed handler
        /// is detached first and reattached at the end, so restoring the splitter's Expanded state
        /// does not fire it, and it is never subscribed twice.
        /// </summary>
        private void SplitOrientationButton_Click(object sender, EventArgs e)
        {
            if (SplitterHandlersAttached)
                commonPropertiesSplitter.ExpandedChanged -= new DevComponents.DotNetBar.ExpandChangeEventHandler(expandableSplitterUpperLower_ExpandedChanged);
            int i;
            // The default is "1". A value that does not parse leaves i at 0, which takes the else
            // branch and switches to orientation 1.
            Int32.TryParse(
    ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.
GetGeneralSetting("SplitContainerPropChart_CurrentOrientation", "1").
settingValue, out i);
            if (i == 1)
            {
                // In orientation 1 the position is saved only while the splitter is expanded, so a
                // collapsed position never overwrites the stored vertical distance.
                if (ChannelSplitter.Expanded)
                {
                    ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.
                        SetGeneralSetting("SplitContainerPropChart_VSplitterDistance",
                                          new AppLevelECTSetting(ChannelSplitter.SplitPosition.
                                                                     ToString()));
                }
                string newOrientation = "0";
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.
                    SetGeneralSetting("SplitContainerPropChart_CurrentOrientation", new AppLevelECTSetting(newOrientation));
            }
            else
            {
                // In the other orientation the horizontal distance is saved without checking
                // Expanded.
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.
                    SetGeneralSetting("SplitContainerPropChart_HSplitterDistance",
                                      new AppLevelECTSetting(ChannelSplitter.SplitPosition.
                                                                 ToString()));
                string newOrientation = "1";
                ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.
                    SetGeneralSetting("SplitContainerPropChart_CurrentOrientation", new AppLevelECTSetting(newOrientation));
            }
            Apply_CurrentFormLayout();
            SetPropertiesChartLayout(ChannelGridAndChartSplitAutoPosition);
            // The saved expanded state is reapplied after the layout rebuild.
            string r = ElneTix.SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CommonPropertiesSplitterIsExpanded", bool.FalseString).settingValue;
            commonPropertiesSplitter.Expanded = (r == bool.TrueString);
            commonPropertiesSplitter.ExpandedChanged += new DevComponents.DotNetBar.ExpandChangeEventHandler(expandableSplitterUpperLower_ExpandedChanged);
            SplitterHandlersAttached = true;
        }

        /// <summary>
        /// Selects cursor 0 as the last used cursor, but only once series data exists.
        /// </summary>
        private void OnFirstCursorRequested(object sender, EventArgs e)
        {
            if (SeriesData.Count() > 0)
                SetLastUsedCursorIndex(0);
        }
        /// <summary>
        /// Cursor 1 can be chosen only with series data and when exactly two cursors are in use.
        /// </summary>
        private void OnSecondCursorRequested(object sender, EventArgs e)
        {
            if (SeriesData.Count() > 0 && CursorsCount == 2)
                SetLastUsedCursorIndex(1);
        }

        /// <summary>
        /// Any expand or collapse of the splitter reruns the properties/chart layout with the
        /// auto-position setting.
        /// </summary>
        private void OnSplitterExpandedChanged(object sender, DevComponents.DotNetBar.ExpandedChangeEventArgs e)
        {
            SetPropertiesChartLayout(ChannelGridAndChartSplitAutoPosition);
        }

#endregion


    }
}
