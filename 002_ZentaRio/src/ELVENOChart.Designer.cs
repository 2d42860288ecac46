using System;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;

using LightningChartLib.WinForms.Charting;
using LightningChartLib.WinForms.Charting.Axes;
using LightningChartLib.WinForms.Charting.Views.ViewXY;
using LightningChartLib.WinForms.Charting.Annotations;
using LightningChartLib.WinForms.Charting.Titles;

using GallaNor;
using LandaVik;

using DevComponents.DotNetBar.SuperGrid.Style;

using DevComponents.DotNetBar.SuperGrid;

using ElneTix;

using DevComponents.DotNetBar.Controls;


namespace ZentaRio
{
    public partial class ELVENOChart : System.Windows.Forms.UserControl
    {
        private void OnFirstCursorClick(Object sender, System.Windows.Forms.MouseEventArgs e)
        {
            SetLastUsedCursorIndex(0);
        }

        private void OnSecondCursorPositionChanged(Object sender, LightningChartLib.WinForms.Charting.Views.ViewXY.PositionChangedEventArgs e)
        {
            e.CancelRendering = true;
            SyncCursorsFromOverview(1);
        }

        private void OnSecondCursorClick(Object sender, System.Windows.Forms.MouseEventArgs e)
        {
            SetLastUsedCursorIndex(1);
        }

        private double GetCursorXValue()
        {
            int[] s = new int[1];
            s[0] = cursorPixelX;

            double[] s1;

            LightningChartLib.WinForms.Charting.Axes.AxisX axiscorr = mainChart.ViewXY.XAxes[0];

            axiscorr.CoordsToValues(s, out s1, false);


            return s1[0];
        }

        private bool ScrollAxisToInclude(double rValoreDaImpostare)
        {
            LightningChartLib.WinForms.Charting.Axes.AxisX axiscorr = mainChart.ViewXY.XAxes[0];

            if (rValoreDaImpostare < axiscorr.Minimum)
            {
                double dif = rValoreDaImpostare - axiscorr.Minimum;
                axiscorr.Minimum += dif;
                axiscorr.Maximum += dif;
                if (ZoomHandler.GetZoomCount() == 1)
                {
                    ZoomHandler.AddZoom(axiscorr.Minimum, axiscorr.Maximum);
                    NotifyRangeChanged();
                }
                return true;
            }

            if (rValoreDaImpostare > axiscorr.Maximum)
            {
                double dif = rValoreDaImpostare - axiscorr.Maximum;
                axiscorr.Minimum += dif;
                axiscorr.Maximum += dif;
                if (ZoomHandler.GetZoomCount() == 1)
                {
                    ZoomHandler.AddZoom(axiscorr.Minimum, axiscorr.Maximum);
                    NotifyRangeChanged();
                }
                return true;
            }
            return false;
        }

        private void RecalculateLabelWidths()
        {
            int i = 0;
            int j = 0;
            foreach (string GUID in SeriesData.GetACopyOfPrivateDictionary().Keys)
            {
                if (SeriesData.GetSeriesVisible(GUID))
                {
                    // La prima stringa da scrivere in tabella le proprietá del dato

                    // necessita di una stringa
                    string canale = SeriesData.GetChannelDisplayName(GUID);
                    if (canale == "")
                        canale = SeriesData.GetChannelFactoryName(GUID);
                    int lmin = canale.Length;
                    if (lmin > i)
                        i = lmin;

                    // Il secondo parametro su misura secondo l'unitá di misura
                    int lmax = SeriesData.GetUnit(GUID).Length;
                    if (lmax > j)
                        j = lmax;
                }
            }
            maxNameLength = i;
            maxUnitLength = j;
            Array.Resize(ref XValuesBuffer, 0);
        }

        private void UpdateCursorDisplay(int type)
        {
            if (seriesDataGrid.Rows.Count == 0)
            {
                return;
            }

            float rzfsize = fontScalePercent / 100f;

            isChannelListCompacted = true;
            firstCursorClamped = false;
            isComparedLogLoaded = false;
            if (mainChart.ViewXY.LineSeriesCursors.Count == 0)
            {
                return;
            }

            if (!areGridEventsHooked && !PlayTask)
            {
                double valore = GetCursorXValue();
                if (type == 0)
                {
                    firstCursorClamped = ScrollAxisToInclude(valore);
                }
                else if (type == 1)
                {
                    isComparedLogLoaded = ScrollAxisToInclude(valore);
                }
            }

            var valueA = primaryCursor.ValueAtXAxis;
            double valueB = valueA;

            // Secondo Cursore dinamico passato
            if (CursorsCount == 2)
            {
                valueB = secondaryCursor.ValueAtXAxis;
            }

            double valueSelected;
            if (activeCursorIndex == 0)
            {
                valueSelected = valueA;
            }
            else
            {
                valueSelected = valueB;
            }

            // Stampo le label
            LightningChartLib.WinForms.Charting.Annotations.AnnotationXY Annotation1 = mainChart.ViewXY.Annotations[0];


            float boundbottom;
            boundbottom = mainChart.ViewXY.GetMarginsRect(true).Bottom;
            double bottomValue;
            mainChart.ViewXY.YAxes[0].CoordToValue(boundbottom, out bottomValue, false);

            Annotation1.TargetAxisValues.X = valueSelected;
            Annotation1.TargetAxisValues.Y = bottomValue;
            Annotation1.TextStyle.Font = new Font("Lucida console", rzfsize * (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier) / fontScale, FontStyle.Regular);

            if (SeriesData.Count() > 0)
            {
                string uno;
                bool relative;
                if (LightningChartLib.WinForms.Charting.AxisValueType.DateTime != mainChart.ViewXY.XAxes[0].ValueType)
                {
                    relative = false;
                    uno = StringModule.NUM_to_STRINGA_decimali_significativi(primaryCursor.ValueAtXAxis, TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".");
                    if (Duration[0] > 0.0)
                    {
                        string dummy2 = ProjectLibrary.StringTimeFromSeconds(primaryCursor.ValueAtXAxis, ref relative);
                        if (relative)
                            uno += " (" + dummy2 + ")";
                    }

                    this.firstCursorLabel.Text = uno;
                }
                else
                {
                    TimeSpan t = TimeSpan.FromSeconds(primaryCursor.ValueAtXAxis);
                    double CoordDimensionalLength = overviewChart.ViewXY.XAxes[0].DateTimeToAxisValue(MainPart.DataInizioParte);

                    double deltaTime = t.TotalSeconds - CoordDimensionalLength;

                    DateTime dt = MainPart.DataInizioParte.AddSeconds(deltaTime);
                    string dString = dt.ToString("yyyy/MM/dd HH:mm:ss.FFFFFFF", System.Globalization.CultureInfo.InvariantCulture);
                    this.firstCursorLabel.Text = dString;
                }


                string uno1;
                // Gestione label Cursore 2
                if (CursorsCount == 2)
                {
                    bool relative2 = false;
                    uno1 = StringModule.NUM_to_STRINGA_decimali_significativi(secondaryCursor.ValueAtXAxis, TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".");
                    if (LightningChartLib.WinForms.Charting.AxisValueType.DateTime != mainChart.ViewXY.XAxes[0].ValueType)
                    {
                        if (Duration[0] > 0.0)
                        {
                            string dummy2 = ProjectLibrary.StringTimeFromSeconds(secondaryCursor.ValueAtXAxis, ref relative2);
                            if (relative2)
                                uno1 += " (" + dummy2 + ")";
                        }
                        this.SecondCursorLabel.Text = uno1;
                    }
                    else
                    {
                        TimeSpan t = TimeSpan.FromSeconds(secondaryCursor.ValueAtXAxis);
                        double CoordDimensionalLength = overviewChart.ViewXY.XAxes[0].DateTimeToAxisValue(MainPart.DataInizioParte);

                        double deltaTime = t.TotalSeconds - CoordDimensionalLength;

                        DateTime dt = MainPart.DataInizioParte.AddSeconds(deltaTime);
                        string dString = dt.ToString("yyyy/MM/dd HH:mm:ss.FFFFFFF", System.Globalization.CultureInfo.InvariantCulture);
                        SecondCursorLabel.Text = dString;
                    }
                    string uno3;
                    uno3 = StringModule.NUM_to_STRINGA_decimali_significativi((secondaryCursor.ValueAtXAxis - primaryCursor.ValueAtXAxis), TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".");//Cursore 2 - 1
                    if (Duration[0] > 0.0)
                    {
                        string dummy2 = ProjectLibrary.StringTimeFromSeconds((secondaryCursor.ValueAtXAxis - primaryCursor.ValueAtXAxis), ref relative2);
                        if (relative2)
                            uno3 += " (" + dummy2 + ")";
                    }
                    this.dtime.Text = uno3;
                }
                else
                {
                    this.SecondCursorLabel.Text = "";
                    this.dtime.Text = "";
                }
            }
            else
            {
                if (this.firstCursorLabel.Text != "")
                {
                    this.firstCursorLabel.Text = "";
                }
                if (this.SecondCursorLabel.Text != "")
                {
                    this.SecondCursorLabel.Text = "";
                }
                if (this.dtime.Text != "")
                {
                    this.dtime.Text = "";
                }
            }



            StringBuilder valoreannotazione = new StringBuilder();
            int[] queheight = new int[10];
            int dim = (int)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier);
            Font localfont = new Font("Lucida console", rzfsize * (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier), FontStyle.Regular);
            Graphics measureGraphics = this.CreateGraphics();
            var stringsize = StringModule.DimensionestringaGenerico(measureGraphics, "Ag", localfont);
            measureGraphics.Dispose();
            localfont.Dispose();
            int altezzariga = (int)(stringsize.Height / fontScale);
            int labelY = 40 + dim;
            bool curfound = seriesDataGrid.Columns["AverageBetweenCursorsC"].Visible || seriesDataGrid.Columns["MinimumBetweenCursorsC"].Visible || seriesDataGrid.Columns["MaximumBetweenCursorsC"].Visible || seriesDataGrid.Columns["DifferenceC"].Visible;
            int firstCurSegment = -1;

            for (int tutte = 0; tutte < seriesDataGrid.Rows.Count; tutte++)
            {


                string GUID = Convert.ToString(seriesDataGrid.Rows[tutte].Cells["GUIDC"].Value);
                var gotValue = SeriesData.GetFormat(GUID);

                string res1 = "---";
                string res2 = "---";

                int idx = GetAssignYAxisIndex(mainChart, GUID);
                if (idx >= 0)
                {
                    double solvedY;

                    double nearestY;
                    int nearestIndex;
                    double nearestX;


                    if (type != 1)
                    {
                        bool solved = TrySolveYValue(GUID, primaryCursor.ValueAtXAxis, out solvedY);


                        SolveNearestDataPoint(GUID, primaryCursor.ValueAtXAxis, solvedY, out nearestX, out nearestY, out nearestIndex);
                        SeriesData.SetCurrentValues1XIndex(GUID, nearestIndex);

                        if (solved && (nearestIndex >= 0))
                        {
                            if (firstCurSegment == -1)
                            {
                                firstCurSegment = idx;
                            }
                            double shownValue;

                            if (MostraSolodicifra)
                            {
                                shownValue = solvedY;
                            }
                            else
                            {
                                shownValue = nearestY;
                            }
                            res1 = shownValue.ToString(gotValue);
                            SeriesData.SetCurrentValues1(GUID, shownValue);
                        }
                        else
                        {
                            res1 = "---";
                            SeriesData.SetCurrentValues1(GUID, double.NaN);
                            SeriesData.SetCurrentValues1XIndex(GUID, -1);
                        }

                    }

                    if (CursorsCount == 2)
                    {
                        if ((type != 0))
                        {
                            bool solved2 = TrySolveYValue(GUID, secondaryCursor.ValueAtXAxis, out solvedY);
                            SolveNearestDataPoint(GUID, secondaryCursor.ValueAtXAxis, solvedY, out nearestX, out nearestY, out nearestIndex);

                            SeriesData.SetCurrentValues2XIndex(GUID, nearestIndex);

                            if (solved2 && (nearestIndex >= 0))
                            {
                                if (firstCurSegment == -1)
                                {
                                    firstCurSegment = idx;
                                }
                                double shownValue;

                                if (MostraSolodicifra)
                                {
                                    shownValue = solvedY;
                                }
                                else
                                {
                                    shownValue = nearestY;
                                }
                                res2 = shownValue.ToString(gotValue);
                                SeriesData.SetCurrentValues2(GUID, shownValue);
                            }
                            else
                            {
                                res2 = "---";
                                SeriesData.SetCurrentValues2(GUID, double.NaN);

                                SeriesData.SetCurrentValues2XIndex(GUID, -1);
                            }
                        }

                        int index1 = SeriesData.GetCurrentValues1XIndex(GUID);
                        int index2 = SeriesData.GetCurrentValues2XIndex(GUID);

                        if (curfound && index1 >= 0 && index2 >= 0)
                        {
                            var v1 = GetYValueFromGUID(mainChart, GUID, index1);
                            var v2 = GetYValueFromGUID(mainChart, GUID, index2);

                            double Av = 0;
                            double Max = double.MinValue;
                            int imax = -1;
                            double Min = double.MaxValue;
                            int imin = -1;
                            double diff = 0;


                            if (index1 == index2)
                            {
                                diff = 0;
                                Av = v1;
                                Min = v1;
                                imin = index1;
                                Max = v1;
                                imax = index1;

                            }
                            else
                            {

                                double[] yIndexValues;
                                yIndexValues = GetYValuesFromGUID(mainChart, GUID, index1, index2);



                                try
                                {
                                    diff = v2 - v1;
                                    if (index1 != index2)
                                    {
                                        int invalidCount = 0;
                                        double localtotal = 0;

                                        for (int i = 0; i < System.Math.Abs(index1 - index2) + 1; i++)
                                        {
                                            var vt = yIndexValues[i];
                                            if (MDFUtility.HasValue(vt))
                                            {
                                                if (vt < Min)
                                                {
                                                    Min = vt;
                                                    imin = i + System.Math.Min(index1, index2);
                                                }

                                                if (vt > Max)
                                                {
                                                    Max = vt;
                                                    imax = i + System.Math.Min(index1, index2);
                                                }

                                                localtotal += vt;
                                            }
                                            else
                                            {
                                                invalidCount++;
                                            }

                                        }

                                        try
                                        {

                                            int validCount = System.Math.Abs(index2 - index1) - invalidCount + 1;
                                            Av = validCount > 0 ? ((localtotal) / validCount) : 0;
                                        }
                                        catch (Exception)
                                        {
                                            Av = 0;
                                        }

                                    }
                                    else
                                    {
                                        Av = v1;
                                        Min = v1;
                                        imin = index1;
                                        Max = v1;
                                        imax = index1;
                                    }
                                }
                                catch
                                {
                                    diff = 0;
                                    Av = v1;
                                    Min = v1;
                                    imin = index1;
                                    Max = v1;
                                    imax = index1;
                                }
                            }

                            SeriesData.SetMinimumBetweenCursors(GUID, Min);
                            SeriesData.SetMinimumBetweenCursorsIndex(GUID, imin);
                            SeriesData.SetDifferenceBetweenCursors(GUID, diff);
                            SeriesData.SetAverageBetweenCursors(GUID, Av);
                            SeriesData.SetMaximumBetweenCursors(GUID, Max);
                            SeriesData.SetMaximumBetweenCursorsIndex(GUID, imax);
                        }
                        else
                        {
                            SeriesData.SetMinimumBetweenCursors(GUID, double.NaN);
                            SeriesData.SetMinimumBetweenCursorsIndex(GUID, -1);
                            SeriesData.SetDifferenceBetweenCursors(GUID, double.NaN);
                            SeriesData.SetAverageBetweenCursors(GUID, double.NaN);
                            SeriesData.SetMaximumBetweenCursors(GUID, double.NaN);
                            SeriesData.SetMaximumBetweenCursorsIndex(GUID, -1);
                        }

                    }

                    if (GetSeriesVisible(mainChart, GUID))
                    {
                        string labelname = SeriesData.GetChannelDisplayName(GUID);
                        if (labelname == "")
                            labelname = SeriesData.GetChannelFactoryName(GUID);

                        var localstitle = GetSeriesTitle(GUID);
                        localstitle.AllowUserInteraction = true;


                        string valore;

                        int dummy15;
                        int wiset;

                        if (activeCursorIndex == 0)
                        {
                            valore = labelname.PadRight(maxNameLength) + " " + res1.PadLeft(8);
                            if (maxUnitLength > 0)
                            {
                                string unit = SeriesData.GetUnit(GUID);
                                if (unit == "")
                                    unit = "-";
                                valore = valore + " " + unit.PadLeft(maxUnitLength);
                            }

                            localstitle.HorizontalAlign = AlignmentHorizontal.Left;
                        }
                        else
                        {

                            valore = labelname.PadRight(maxNameLength) + " " + res2.PadLeft(8);
                            if (maxUnitLength > 0)
                            {
                                string unit = SeriesData.GetUnit(GUID);
                                if (unit == "")
                                    unit = "-";
                                valore = valore + " " + unit.PadLeft(maxUnitLength);
                            }
                            localstitle.HorizontalAlign = AlignmentHorizontal.Right;
                        }


                        int rid = ClampSegment(GUID, SeriesData.GetSegment(GUID));
                        dummy15 = 10;


                        if (SegmentCount == 1)
                        {
                            wiset = dummy15 * 4;
                        }
                        else
                        {
                            wiset = dummy15 * 2;
                        }



                        if (isChannelGridBusy)
                        {
                            localstitle.Text = valore;


                            Color nn = SeriesData.GetColor(GUID);

                            localstitle.Color = Color.White;
                            localstitle.Fill.Color = ChartTools.CalcGradient(Color.FromArgb(200, Color.White), Color.FromArgb(200, nn), 50);
                            localstitle.Fill.GradientColor = ChartTools.CalcGradient(Color.FromArgb(200, Color.Black), Color.FromArgb(200, nn), 50);
                            localstitle.Font = new Font("Lucida console", rzfsize * (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier) / fontScale, FontStyle.Regular);


                            LightningChartLib.WinForms.Charting.PointIntXY valk = new LightningChartLib.WinForms.Charting.PointIntXY(0, -(channelColumnWidths[rid] / 2) + wiset + labelY + queheight[rid] * altezzariga);

                            localstitle.Offset = valk;

                            pointsByName[GUID] = new LightningChartLib.WinForms.Charting.PointIntXY(valk.X, valk.Y);

                            localstitle.Visible = true;

                            queheight[rid] = queheight[rid] + 1;

                        }
                        else
                        {
                            localstitle.Visible = false;
                        }

                        if (isAnnotationDirty)
                        {
                            valoreannotazione.AppendLine(valore);
                        }


                    }
                }
            }


            if (isAnnotationDirty)
            {
                Annotation1.Text = valoreannotazione.ToString();
                Annotation1.Visible = Annotation1.Text != "";
            }
            else
            {
                Annotation1.Visible = false;
            }


            bool retrimValue;
            if (firstCurSegment > -1)
            {
                retrimValue = true;
            }
            else
            {
                retrimValue = false;
            }
            UpdateCustomAxisTicks(retrimValue, valueSelected);



            isChannelListCompacted = false;

            StartUpdateCurrentValuesWorker("POSCHANGED");

        }


        private void SyncOverviewCursors()
        {
            ToggleFirstCursorPositionChanged(false);
            ToggleFirstCursorMouseClick(false);
            ToggleSecondCursorPositionChanged(false);
            ToggleSecondCursorMouseClick(false);

            if (((OverviewCursorA != null) && (primaryCursor != null)))
            {
                if ((OverviewCursorA.ValueAtXAxis != primaryCursor.ValueAtXAxis))
                {
                    OverviewCursorA.ValueAtXAxis = primaryCursor.ValueAtXAxis;
                }
            }

            if (((OverviewCursorB != null) && (secondaryCursor != null)))
            {
                if ((OverviewCursorB.ValueAtXAxis != secondaryCursor.ValueAtXAxis))
                {
                    OverviewCursorB.ValueAtXAxis = secondaryCursor.ValueAtXAxis;
                }
            }

            ToggleFirstCursorPositionChanged(true);
            ToggleFirstCursorMouseClick(true);
            ToggleSecondCursorPositionChanged(true);
            ToggleSecondCursorMouseClick(true);
        }

        public void SetLastUsedCursorIndex(int cursorindex)
        {
            if (activeCursorIndex != cursorindex)
            {
                isChangingCursor = true;
                activeCursorIndex = cursorindex;
                if (SeriesData.Count() > 0)
                {
                    BeginChartUpdate();
                    UpdateCursorDisplay(-1);
                    EndChartUpdate();
                }
                switch (cursorindex)
                {
                    case 0:
                        firstCursorLabel.Font = new Font(firstCursorLabel.Font.FontFamily, 13f / fontScale, FontStyle.Bold);
                        SecondCursorLabel.Font = new Font(SecondCursorLabel.Font.FontFamily, (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier), FontStyle.Regular);
                        break;

                    case 1:
                        firstCursorLabel.Font = new Font(firstCursorLabel.Font.FontFamily, (float)FontModule.GetCustomFontSize(ProjectLibrary.screenBasedMultiplier), FontStyle.Regular);
                        SecondCursorLabel.Font = new Font(SecondCursorLabel.Font.FontFamily, 13f / fontScale, FontStyle.Bold);
                        break;
                }
                isChangingCursor = false;
            }
        }

        private void SyncCursorsFromOverview(int type)
        {
            if (mainChart == null)
            {
                return;
            }
            try
            {
                // Avviso il blocco degli eventi, per non fare casino ih,ih
                areGridEventsHooked = true;

                BeginChartUpdate();
                if ((type == 0 || type == -1))
                {
                    // Aggiorna Cursore in caso di moviementi del grafico : master A
                    if (((OverviewCursorA != null) && (primaryCursor != null)))
                    {
                        if ((OverviewCursorA.ValueAtXAxis != primaryCursor.ValueAtXAxis))
                        {
                            primaryCursor.ValueAtXAxis = OverviewCursorA.ValueAtXAxis;
                        }
                    }
                }

                // Aggiorna Cursore in caso di moviementi del grafico : master A
                if ((type == 1 || type == -1))
                {
                    if (((OverviewCursorB != null) && (secondaryCursor != null)))
                    {
                        if ((OverviewCursorB.ValueAtXAxis != secondaryCursor.ValueAtXAxis))
                        {
                            secondaryCursor.ValueAtXAxis = OverviewCursorB.ValueAtXAxis;
                        }
                    }
                }

                EndChartUpdate();
                // Ripristino il cuore pulsante
                areGridEventsHooked = false;
                if (type >= 0)
                {
                    SetLastUsedCursorIndex(type);
                }
            }
            catch (System.Exception E)
            {
                CommonModuleAC.SuperDebugPrint(E.Message);
            }
        }

        private void OnViewChanged(Object sender, System.EventArgs e)
        {
            SyncCursorsFromOverview(-1);
        }
    }

}
