/*
 * Connects device selection to the oscilloscope chart and translates the form's captions.
 * ChooseDevice asks ProjectLibrary to select the device named in DeviceList. It then reads that
 * device's period, buffer and trigger settings into the acquisition controls and lists its usable
 * channels in the enabling grid and the trigger list. Finally it rebuilds the chart from the grid
 * rows the user enabled. LoadChartConfiguration turns the enabled rows into a channel table,
 * starts an empty session from it and loads the session's first part into the chart. State is
 * shared through ProjectLibrary (MyOscilloscope, deviceIsSet, oscilloscopeConfigurationIsLoaded)
 * and through the form's chart, basePeriodValue and autoScaleByChannel fields, so the grid must be
 * filled before the chart configuration reads it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Resources;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using System.Linq;
using System.ComponentModel;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.SuperGrid;
using ZentaRio;
using GallaNor;

namespace EvteLio
{
    public partial class FrmMDI : Form
    {

        /// <summary>
        /// Each caption is looked up by key through TranslationBaseOnInterfaceTable; the trailing
        /// comments give the matching Italian caption. Renaming a key here without adding it to the
        /// interface table changes only the caption, not any control behaviour.
        /// </summary>
        private void ApplyMenuTexts()
        {
            FileToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("File");              //FILE
            OpenMenu_Quick.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Open_Q");             //APRI
            OpenMenu_Quick_Select_Channels.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Open_Q_ChannelSelection");           //APRI CON SELEZIONE DEI CANALI
            OpenMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Open");               //APRI
            OpenFileForComparisonMenu_Quick.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("OpenCompare_Q");      //APRI CONFRONTO
            OpenFileForComparisonMenu_Quick_Select_Channels.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("OpenCompare_Q_ChannelSelection");            //APRI CONFRONTO CON SELEZIONE DEI CANALI
            OpenFileForComparisonMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("OpenCompare");        //APRI FILE CONFRONTO
            CloseComparisonFileMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("CloseCompare");       //CHIUDI CONFRONTO
            PrintToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Print");               //STAMPA
            ExportToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Export");              //ESPORTA
            ExportOptionsIncludedInTheChartingLibraryToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ExportTC");            //ESPORTA SU CANALE DI MISURA
            ExportImage.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ExportImage");         //ESPORTA IMMAGINE
            ExportToCsvFileToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ExportCSV");            //ESPORTA CSV
            ExportToEBLfileToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ExportEBL");            //ESPORTA EBL
            ExportToMDFFileToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ExportMDF");           //ESPORTA MDF
            ExportTo2DFormatToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Export2D");            //ESPORTA 2D
            ExitToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Exit");                //ESCI
            pz.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("PreviousZoom");        //ZOOM PRECEDENTE
            ZoomOutToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ZoomOut");             //ZOOM COMPLESSIVO
            CursorsMenuItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Cursors");             //CURSORI
            CursorWidthMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("CursorWidth");         //LARGHEZZA CURSORI
            OffsetMenuGroup.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Offset");              //OFFSET
            offsetValueToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("OffsetValue");        //VALORE OFFSET
            offsetBetween2XValuesToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("OffsetBetween2XValues");            //CALCOLA OFFSET  TRA X1 E X2
            OptionsMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Options");           //OPZIONI
            BackgroundColorMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("BackgroundColor");    //COLORE DI SFONDO
            BlackBackgroundMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("BlackBackground");    // SFONDO NERO
            WhiteBackgroundMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("WhiteBackground");    // SFONDO BIANCO
            AxesGridManagementMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("AxesGridManagement");     //GESTIONE DELLA GRIGLIA DEGLI ASSI
            showXAxisGridLinesMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ShowTheXAxisGrid");   //   MOSTRA LA GRIGLIA ASSE X
            showYAxesGridLinesMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ShowTheYAxesGrid");    //  MOSTRA LA GRIGLIA ASSI Y
            axesGridLinesColorMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("SetAxisGridColour");   //  IMPOSTA COLORE DELLA GRIGLIA
            LayoutListManagementMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("LayoutCatalogManagement");    //   GESTIONE CATALOGO DEI LAYOUT
            FileBasedLayoutListMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("LayoutCatalog_File");   //   CATTURA LAYOUT CORRENTE (FILE)
            CommonLayoutListMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("LayoutCatalog_Common");    //   CATTURA LAYOUT CORRENTE (COMUNE)
            SegmentCountToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("SegmentCount");    // N° DI SEGMENTI
            CursorsMenuItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Cursors");    //CURSORI
            eventToolStripMenuItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Events");    //EVENTI
            eventLineWidth.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLineWidth");    // SPESSORE LINEE EVENTI
            eventLinePattern.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLinePattern");    //TIPO LINEE DEGLI EVENTI
            eventLineColor.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLineColor");    // COLORE LINEE DEGLI EVENTI
            showEventOffset.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ShowEventOffset");    // VISUALIZZA OFFSET EVENTI
            showEventIndex.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ShowEventIndex");    // VISUALIZZA NUMERO EVENTI
            eventSolidLine.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLinePattern_Solid");     //CONTINUA
            eventDashLine.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLinePattern_Dash");    //TRATTEGGIATA
            eventDashDotLine.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLinePattern_DashDot");    //TRATTEGGIO-PUNTO
            eventDotLine.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLinePattern_Dot");    //PUNTINATA
            eventSmallDotLine.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EventLinePattern_SmallDot");     //PUNTINATA FITTA
            OptionsMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("Options");    // OPZIONI
            TTHelpMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ChartToolTip");    // IMPOSTAZIONI TOOL TIP E BALLOON
            ValuesOnBalloonMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("CurrentValuesOnBalloon");     //VISUALIZZA VALORI CORRENTI NEL BALLOON
            AutoSplitPositionMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("AutoSplitPosition");    //VISUALIZZA SEPARATORI A POSIZIONE AUTOMATICA
            YValuesAreInterpolated.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("YValuesAreInterpolated");    // VISUALIZZA NOTA PER VALORE INTERPOLATO
            ValuesOnChartBackgroundMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("CurrentValuesOnChartBackground");    // VISUALIZZA VALORI CORRENTI SULLO SFONDO DEL CHART
            ApplySavedChannelPropertiesMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ApplySavedChannelProperties");    // APPLICA PROPRIETA' DEI CANALI SALVATI NELLO STORICO
            ClearHistoryMenu.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ClearChannelPropertiesHistory");    // CANCELLA STORICO DELLE PROPRIETA DEI CANALI
            UserInteractionWhileOpeningFilesMenuItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("UserInteractionWhileOpeningFiles");    //INTERAZIONE CON L'UTENTE IN APERTURA FILE
            AutomaticallyDeleteDuplicateChannelsMenuItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("AutomaticallyDeleteDuplicateChannels");    // ELIMINA AUTOMATICAMENTE I CANALI DUPLICATI
            AskTheUserWhetherToShowDuplicateChannelsMenuItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("AskTheUserWhetherToShowDuplicateChannels");    // CHIEDI ALL'UTENTE SE VISUALIZZARE E ELIMINARE I CANALI DUPLICATI

            // Grid columns are indexed by name, so these strings must match the column names
            // defined for the grids; FillChannelGrid and LoadSelectedChannels read the same
            // ChannelName, ChannelDisplayName, EnabledChannel and AutoScale cells.
            channelEnablingGrid.PrimaryGrid.Columns["ChannelName"].HeaderText = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ChannelSelectionGrid_ChannelName");
            channelEnablingGrid.PrimaryGrid.Columns["ChannelDisplayName"].HeaderText = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ChannelSelectionGrid_ChannelDisplayName");
            channelEnablingGrid.PrimaryGrid.Columns["EnabledChannel"].HeaderText = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ChannelSelectionGrid_Enabled");
            channelEnablingGrid.PrimaryGrid.Columns["AutoScale"].HeaderText = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("ChannelSelectionGrid_AutoScale");

            history.PrimaryGrid.Columns["Index"].HeaderText = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("History_Index");
            history.PrimaryGrid.Columns["DateAndTime"].HeaderText = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("History_DateAndTime");

            // Acquisition panel captions; ReloadDataButton receives its translation as a tooltip
            // rather than as visible text.
            DeviceLabel.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("DEVICE");                  //DEVICE
            BasePeriodLabel.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("BASEPERIOD");                 //PERIODO BASE
            DataPercLabel.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("DATABUFFERPERCENTAGE");      //DATABUFFERPERCENTAGE
            DataPercentageAfterTriggerLabel.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("DATAPERCENTAGEAFTERTRIGGER");      //DATAPERCENTAGE
            TriggerTypeLabel.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("TRIGGERTYPE");                 //TRIGGERTYPE
            TriggerVariableValueLabel.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("TRIGGERCHANNELREFERENCEVALUE");                 //CORRISPONDENZA EVENTO
            StartStopButton.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("STARTSTOP");                 //STARTSTOP
            SingleRunButton.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("SINGLERUN");                 //RUN SINGOLO
            ReloadDataButton.Tooltip = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("RELOADDATA");                 //RELOAD DATI
            ExportItem.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EXPORTALL");                 //ESPORTA
            ExportMDF.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EXPORTALLMDF");                  //MDF
            ExportCSV.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("EXPORTALLCSV");                 //CSV
            FilePrefixLabel.Text = ElneTix.LanguageAndUIStaticClass.TranslationBaseOnInterfaceTable("FILEPREFIX");                  //FILE-PREFIX-      
        }




        /// <summary>
        /// Tears down the current chart so that CreateChartControl builds a fresh one. Layouts are
        /// saved first, then the control at the given layout cell is removed, the current-values
        /// worker is stopped with the form's title and the chart is disposed. Does nothing when no
        /// chart exists.
        /// </summary>
        private void DisposeChartControl(TableLayoutPanel layout, int column, int row)
        {
            if (chart != null)
            {
                chart.SaveAllLayoutIfChanged();
                // Removes whatever control occupies the cell, which is expected to be the chart
                // placed there by CreateChartControl with the same column and row.
                layout.Controls.Remove(layout.GetControlFromPosition(column, row));
                chart.StopUpdateCurrentValuesWorker(this.Text);
                chart.Dispose();
                // Setting the field to null is what lets the next CreateChartControl call
                // construct a new chart instead of only saving layouts.
                chart = null;
            }
        }


        /// <summary>
        /// Builds the chart once and places it in the given layout cell; on every later call it
        /// only saves changed layouts and keeps the existing chart, so the device change path
        /// reuses one control.
        /// </summary>
        private void CreateChartControl(TableLayoutPanel layout, int column, int row)
        {
            if (chart == null)
            {
                progressBar = new ProgressBar();
                // The chart runs in oscilloscope mode and is given the current process id, this
                // form, the remotable interface, the shared data object and a new ProgressBar,
                // which is not added to any layout here.
                chart = new ELVENOChart(Process.GetCurrentProcess().Id, ZentaRio.ELVENOChart.ChartMode.OSCILLOSCOPEMODE, this, ProjectLibrary.MyRemotableInterfaceAC, ProjectLibrary.ECTSharedDataClassACObj, progressBar);
                // Resize, zoom, menu refresh and file change notifications are wired before the
                // chart is added; the file change event goes to an empty handler.
                chart.Resize += new EventHandler(OnChartResize);
                chart.ZoomEvent += new EventHandler(OnChartZoomChanged);
                chart.SetMainFormMenu += new EventHandler(OnChartStatusRefresh);
                chart.CurrentFileChanged += new EventHandler(OnEmptyHandler);
                chart.Visible = true;
                chart.Dock = DockStyle.Fill;
                // Turns on snapping to the nearest data point, and docking fills the assigned cell
                // so the chart follows the layout's size.
                chart.SnapToNearestDataPoint(true);
                layout.Controls.Add(chart, column, row);
            }
            else
            {
                chart.SaveAllLayoutIfChanged();
            }
        }


        private void ChooseDevice()
        {
            // Layouts are saved before the device changes; the null-conditional covers the first
            // selection, when no chart exists yet.
            chart?.SaveAllLayoutIfChanged();



            // An empty device name does nothing, so state from the previous device stays in place.
            if (DeviceList.Text != "")
            {
                // Only Yes and No are handled; any other result from SelectDevice leaves flags,
                // grid and chart untouched.
                MsgBoxResult msgBoxResult = ProjectLibrary.SelectDevice(this, DeviceList.Text);
                if (msgBoxResult == MsgBoxResult.Yes)
                {
                    ProjectLibrary.deviceIsSet = true;
                    // The order matters: settings and grid must be filled before
                    // LoadChartConfiguration, because LoadSelectedChannels reads the grid rows to
                    // build the channel table. LoadSettings runs last, after the chart exists.
                    UpdateDeviceSettings();
                    FillChannelGrid();
                    LoadChartConfiguration();
                    LoadSettings();
                }
                else if (msgBoxResult == MsgBoxResult.No)
                {
                    // On No both flags are cleared, yet the settings, grid and chart are still
                    // rebuilt so the controls reflect the unselected state before
                    // RefreshControlsState recomputes what is enabled.
                    ProjectLibrary.deviceIsSet = false;
                    ProjectLibrary.oscilloscopeConfigurationIsLoaded = false;
                    UpdateDeviceSettings();
                    FillChannelGrid();
                    LoadChartConfiguration();
                    RefreshControlsState();
                }
            }
        }


        /// <summary>
        /// Places the chart in column 0, row 1 of chartTableLayout and tries to load the enabled
        /// channels. The configuration flag records the outcome, and the controls are refreshed in
        /// both branches so their enabled state matches the flag.
        /// </summary>
        private void LoadChartConfiguration()
        {
            CreateChartControl(chartTableLayout, 0, 1);

            if (LoadSelectedChannels())
            {
                ProjectLibrary.oscilloscopeConfigurationIsLoaded = true;
                // Only after a successful load does the chart fill the oscilloscope's channel
                // dictionary by reference.
                chart.GetChannelBaseData(ref ProjectLibrary.MyOscilloscope.chartChannelsGUIDFormFactoryNameDictionary);
                RefreshControlsState();
            }
            else
            {
                ProjectLibrary.oscilloscopeConfigurationIsLoaded = false;
                RefreshControlsState();
            }


        }


        /// <summary>
        /// The acquisition controls follow the device, its configuration and the channel count
        /// (ApplyPropertiesToGraphMenu); the menus follow the chart's state.
        /// </summary>
        private void RefreshControlsState()
        {
            // Applies the graph properties before refreshing the chart status.
            ApplyPropertiesToGraphMenu();
            UpdateChartStatus();
        }


        /// <summary>
        /// Reads the device's base period and buffer percentages from the server into the
        /// acquisition controls. Every call also resets the multiplier and the trigger controls to
        /// their first items.
        /// </summary>
        private void UpdateDeviceSettings()
        {
            string s = "";

            // ReadChannelValue returns the value as text through the ref string, which starts
            // empty.
            ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_PediodAddress.name, ref s);
            // basePeriodValue is reset before parsing, so a missing value leaves it at 0.0 rather
            // than at the previous device's period.
            basePeriodValue = 0.0;
            // With no period value, basePeriodValue stays at 0.0 and the box shows "#" instead of a
            // number.
            if (s == "#" || s == "")
            {
                BasePeriod.Text = "#";
            }
            else
            {
                bool bb = false;
                // The raw value is parsed with ValVirgoleDouble and divided by 1000; for example
                // "2500" gives basePeriodValue 2.5, which is then formatted with 2 as the digits
                // argument and "." as the separator. The parse flag bb is not checked.
                basePeriodValue = (double)LandaVik.StringModule.ValVirgoleDouble(s, ref bb) / 1000.0;
                BasePeriod.Text = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(basePeriodValue, 2, ".");
            }

            // The multiplier always restarts at its first item with the text "1", whatever was
            // chosen for the previous device.
            BasePeriodMultiplier.SelectedIndex = 0;
            BasePeriodMultiplier.Text = "1";
            BasePeriodMultiplier.Enabled = true;


            // "0", "#" or an empty value all fall back to 100 before the nearest item is picked.
            s = "";
            ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_DataBufferPercentageAddress.name, ref s);
            if (s == "0" || s == "#" || s == "")
            {
                s = "100";
            }

            // Convert.ToInt32 throws a FormatException if the server returns text that is not a
            // whole number, for example "50.5".
            SelectNearestItem(DataPercentage, System.Convert.ToInt32(s));
            DataPercentage.Enabled = true;

            // The same string variable is reused for this read; "#" or an empty value is treated
            // as 0 before the nearest item is picked.
            ProjectLibrary.ectserver.ReadChannelValue(ProjectLibrary.MyOscilloscope.DeviceFullName, ProjectLibrary.MyOscilloscope.XA_AfterTriggerEventDataBufferPercentageAddress.name, ref s);
            if (s == "#" || s == "")
            {
                s = "0";
            }

            SelectNearestItem(DataPercentageAfterTrigger, Convert.ToInt32(s));
            DataPercentageAfterTrigger.Enabled = true;


            // Trigger type returns to its first item and the trigger reference value to "0";
            // Items[0] throws if the combo has no items.
            TriggerType.SelectedIndex = 0;
            TriggerType.Text = Convert.ToString(TriggerType.Items[0]);
            TriggerChannelValue.Text = "0";
        }
        /// <summary>
        /// Picks the item whose integer value is closest to val by a linear scan, setting only
        /// Text, not SelectedIndex. Because the comparison is strict, ties keep the earlier item.
        /// Example: items 25, 50, 75, 100 and val 60 give differences 35, 10, 15, 40, so "50" is
        /// chosen. With items 50, 70 and val 60, both differ by 10 and "50" stays. Every item must
        /// be a string holding an integer, and an empty list throws on Items[0].
        /// </summary>
        private void SelectNearestItem(DevComponents.DotNetBar.ComboBoxItem comboBoxItem, int val)
        {
            string selectedItem = Convert.ToString(comboBoxItem.Items[0]), item;
            // Starting at Int32.MaxValue guarantees the first item replaces the initial choice.
            int diff = Int32.MaxValue;
            foreach (var o in comboBoxItem.Items)
            {
                item = (string)o;
                int curVal = Convert.ToInt32(item);
                int curDiff = Math.Abs(curVal - val);
                if (curDiff < diff)
                {
                    selectedItem = item;
                    diff = curDiff;
                }
            }
            comboBoxItem.Text = selectedItem;
        }

        /// <summary>
        /// Rebuilds the channel grid and the trigger channel list from the oscilloscope's channel
        /// list. A channel is shown only when exactly one row in the device channel table matches
        /// it and that row's scaling ID matches exactly one scaling row; otherwise it is skipped in
        /// both controls, so the grid and the list always contain the same names in the same order.
        /// </summary>
        private void FillChannelGrid()
        {
            channelEnablingGrid.PrimaryGrid.Rows.Clear();
            TriggerChannelNameList.Items.Clear();
            // The trigger list width starts at 200 pixels and only grows to fit longer names.
            float MaxTextWidth = 200;
            foreach (var channel in ProjectLibrary.MyOscilloscope.OscilloscopeChannels)
            {
                string strSelect = "";
                if (ProjectLibrary.ectserver.DeviceIsElfOriented(ProjectLibrary.MyOscilloscope.DeviceFullName))
                {
                    // Devices reported as ELF oriented match on FactoryName; others match on the
                    // numeric TabAdr column with every "*" removed from the name, so "*12" becomes
                    // "(TabAdr=12)".
                    strSelect = "(FactoryName = '" + channel.name + "')";
                }
                else
                {
                    strSelect = "(TabAdr=" + channel.name.Replace("*", "") + ")";
                }
                DataRow[] rowChannel = ProjectLibrary.MyOscilloscope.currentEctDeviceAllChannelTable.Select(strSelect);
                if (rowChannel.Length == 1)
                {
                    string filtro = "ID = " + "'" + Convert.ToString(rowChannel[0]["Channel_ScalingID"]) + "'";
                    // The channel's Channel_ScalingID is used to find its scaling row by ID; the
                    // same two-step lookup is repeated in LoadSelectedChannels, so both select the
                    // same channels.
                    DataRow[] rowsChannelElement = ProjectLibrary.MyOscilloscope.currentEctDeviceScalingTable.Select(filtro);

                    if (rowsChannelElement.Length == 1)
                    {
                        DevComponents.DotNetBar.SuperGrid.GridRow row12 = channelEnablingGrid.PrimaryGrid.NewRow();
                        row12["ChannelName"].Value = channel.name;
                        row12["ChannelDisplayName"].Value = channel.displayName;
                        // New rows start disabled and without autoscale, so nothing is charted
                        // until the user enables channels.
                        row12["EnabledChannel"].Value = false;
                        row12["AutoScale"].Value = false;
                        channelEnablingGrid.PrimaryGrid.Rows.Add(row12);

                        // A 1×1 bitmap supplies a Graphics object for measuring text in the form's
                        // font; both are disposed after each measurement.
                        using (Bitmap measureBitmap = new Bitmap(1, 1))
                        using (Graphics graphics = Graphics.FromImage(measureBitmap))
                        {
                            SizeF size = graphics.MeasureString(channel.name, this.Font);
                            // 40 pixels of margin are added to the measured width; a name
                            // measuring 185.3 pixels gives 225, which replaces the 200 default.
                            int newTextWidth = (int)(size.Width + 40);
                            if (newTextWidth > MaxTextWidth)
                            {
                                MaxTextWidth = newTextWidth;
                            }
                        }
                        TriggerChannelNameList.Items.Add(channel.name);
                    }
                }
            }
            TriggerChannelNameList.ComboWidth = (int)MaxTextWidth;
            TriggerChannelNameList.DropDownWidth = (int)MaxTextWidth;
            // When at least one channel qualified, the first one is preselected as the trigger
            // channel; with none, the list stays empty and unselected.
            if (TriggerChannelNameList.Items.Count > 0)
            {
                TriggerChannelNameList.SelectedIndex = 0;
                TriggerChannelNameList.Text = Convert.ToString(TriggerChannelNameList.Items[0]);
            }
        }


        /// <summary>
        /// Builds the active channel table from the enabled grid rows and loads it into the chart
        /// as a new empty session. Returns false when the channel table template cannot be built,
        /// when the session cannot be started or when the chart fails to load the first part.
        /// </summary>
        private bool LoadSelectedChannels()
        {
            ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Clear();
            // The empty table's schema comes from the embedded Oscilloscope resource, read as the
            // "Channel" element.
            ProjectLibrary.ActiveConfigurationChannelTable = ProjectLibrary.DataTableFromXMLString(EvteLio.Properties.Resources.Oscilloscope, "Channel");

            if (ProjectLibrary.ActiveConfigurationChannelTable == null)
            {
                return false;
            }

            // The autoscale map is rebuilt from every grid row, enabled or not, keyed by channel
            // name.
            autoScaleByChannel.Clear();

            for (int i = 0; i < channelEnablingGrid.PrimaryGrid.Rows.Count; i++)
            {
                DevComponents.DotNetBar.SuperGrid.GridRow row = (DevComponents.DotNetBar.SuperGrid.GridRow)channelEnablingGrid.PrimaryGrid.Rows[i];
                bool autoScaleEnabled = Convert.ToBoolean(row["AutoScale"].Value);
                bool enabled = Convert.ToBoolean(row["EnabledChannel"].Value);
                string channelName = Convert.ToString(row["ChannelName"].Value);
                autoScaleByChannel.Add(channelName, autoScaleEnabled);


                // Only enabled rows become channel rows, using the same FactoryName or TabAdr
                // lookup and scaling match as FillChannelGrid.
                if (enabled)
                {
                    if (ProjectLibrary.MyOscilloscope.currentEctDeviceAllChannelTable != null)
                    {
                        string strSelect;
                        if (ProjectLibrary.ectserver.DeviceIsElfOriented(ProjectLibrary.MyOscilloscope.DeviceFullName))
                        {
                            strSelect = "(FactoryName = '" + channelName + "')";
                        }
                        else
                        {
                            strSelect = "(TabAdr=" + channelName.Replace("*", "") + ")";
                        }
                        DataRow[] rowChannel = ProjectLibrary.MyOscilloscope.currentEctDeviceAllChannelTable.Select(strSelect);
                        if (rowChannel.Length == 1)
                        {
                            string filtro = "ID = " + "'" + Convert.ToString(rowChannel[0]["Channel_ScalingID"]) + "'";
                            DataRow[] rowsChannelElement = ProjectLibrary.MyOscilloscope.currentEctDeviceScalingTable.Select(filtro);

                            if (rowsChannelElement.Length == 1)
                            {
                                var newChannel = ProjectLibrary.ActiveConfigurationChannelTable.NewRow();
                                newChannel["Name"] = channelName;
                                // The display name comes from the column named "VarNameL" followed
                                // by the trimmed text of Selected_Language, so the device table
                                // needs one such column per language.
                                newChannel["DisplayName"] = rowChannel[0]["VarNameL" + ElneTix.LanguageAndUIStaticClass.Selected_Language.ToString().Trim()];
                                newChannel["DeviceName"] = ProjectLibrary.MyOscilloscope.DeviceBaseName;
                                newChannel["IDSymbolBase64"] = ProjectLibrary.ToBase64(ProjectLibrary.MyOscilloscope.deviceDescription);
                                newChannel["Unit"] = rowChannel[0]["Unit"];
                                bool b = false;
                                // The first two gain and offset pairs are parsed from text with
                                // ValVirgoleDouble; the parse flag b is ignored.
                                newChannel["G1"] = LandaVik.StringModule.ValVirgoleDouble(Convert.ToString(rowsChannelElement[0]["G1"]), ref b);
                                newChannel["O1"] = LandaVik.StringModule.ValVirgoleDouble(Convert.ToString(rowsChannelElement[0]["O1"]), ref b);
                                newChannel["G2"] = LandaVik.StringModule.ValVirgoleDouble(Convert.ToString(rowsChannelElement[0]["G2"]), ref b);
                                newChannel["O2"] = LandaVik.StringModule.ValVirgoleDouble(Convert.ToString(rowsChannelElement[0]["O2"]), ref b);
                                // Scaling tables without G3 or O3 columns get 1 and 0 as defaults,
                                // values that leave a gain-and-offset step unchanged.
                                if (ProjectLibrary.MyOscilloscope.currentEctDeviceScalingTable.Columns.Contains("G3"))
                                {
                                    newChannel["G3"] = rowsChannelElement[0]["G3"];
                                }
                                else
                                {
                                    newChannel["G3"] = 1;
                                }
                                if (ProjectLibrary.MyOscilloscope.currentEctDeviceScalingTable.Columns.Contains("O3"))
                                {
                                    newChannel["O3"] = rowsChannelElement[0]["O3"];
                                }
                                else
                                {
                                    newChannel["O3"] = 0;
                                }
                                newChannel["Signed"] = rowChannel[0]["Signed"];
                                newChannel["Size"] = rowChannel[0]["NByte"];
                                // Chart limits come from Mingraph and Maxgraph as doubles. Record
                                // counts and sampling rates start at 0 because the session holds
                                // no data yet.
                                newChannel["Minimum"] = Convert.ToDouble(rowChannel[0]["Mingraph"]);
                                newChannel["Maximum"] = Convert.ToDouble(rowChannel[0]["Maxgraph"]);
                                newChannel["EFIID"] = ProjectLibrary.MyOscilloscope.deviceEFIID;
                                newChannel["IsNumeric"] = true;
                                // Whether the channel is floating point is decided by
                                // EvneZa.IsFloat from the ELFVarType byte.
                                newChannel["Isfloat"] = EvneZa.IsFloat(Convert.ToByte(rowChannel[0]["ELFVarType"]));
                                newChannel["DataRecordCount"] = 0;
                                newChannel["VariableSamplingRate"] = 0;
                                newChannel["AverageSamplingRate"] = 0;
                                newChannel["MinimumSamplingRate"] = 0;
                                newChannel["MaximumSamplingRate"] = 0;
                                newChannel["Managed"] = true;
                                newChannel["Visible"] = true;
                                newChannel["Format"] = rowChannel[0]["Format"];


                                // The row and its name are added together, so
                                // selectedChannelFactoryNamesList follows the table's row order.
                                ProjectLibrary.ActiveConfigurationChannelTable.Rows.Add(newChannel);
                                ProjectLibrary.MyOscilloscope.selectedChannelFactoryNamesList.Add(channelName);

                            }

                        }

                    }

                }

            }



            // The session is built from the table even when no channel was enabled; the chart
            // steps run only when both the session and the first part, parti[0], load.
            if (InitializeChartSession(this, ProjectLibrary.ActiveConfigurationChannelTable))
            {
                if (chart.LoadPartData(this, ProjectLibrary.MyOscilloscope.chartSession, 0, ProjectLibrary.MyOscilloscope.chartSession.parti[0], 0, ElneTix.CommonEnums.SIDE.NONE, false))
                {
                    // At least one chart side is guaranteed before layouts start.
                    if (chart.GetSideCount() < 1)
                    {
                        chart.SetSideCount(1);
                    }
                    // These steps run in this order after loading: saved channel properties are
                    // switched on, layouts start, the default channel button is clicked, series
                    // segments are set and the grid selection code is run.
                    chart.SetApplySavedChannelProperties(true);
                    chart.StartLayouts(false);
                    chart.ClickDefaultChannelButton();
                    chart.SetSeriesSegment();
                    chart.SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else
            {
                return false;
            }

            
        }



        /// <summary>
        /// Replaces the oscilloscope's session with a new one read from the channel table. On
        /// success the file name is cleared because the session comes from the channel table rather
        /// than from a file. On failure the new, unread session stays assigned and false is
        /// returned.
        /// </summary>
        private bool InitializeChartSession(Form frm, DataTable channelTableInput)
        {

            // The previous session is cleared before the new one is assigned, so no data from the
            // last device survives a reload.
            ProjectLibrary.MyOscilloscope.ClearSession();
            ProjectLibrary.MyOscilloscope.chartSession = new ElneTix.SessionClass();
            if (ProjectLibrary.MyOscilloscope.chartSession.ReadEmptyPartFromChannelTable(frm, channelTableInput))
            {
                ProjectLibrary.MyOscilloscope.chartSession.FileName = "";
                return true;

            }
            else
            {
                return false;
            }

        }







    }

}
