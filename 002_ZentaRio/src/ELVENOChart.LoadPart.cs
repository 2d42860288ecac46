using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ElneTix;
using LightningChartLib.WinForms.Charting;

namespace ZentaRio
{
    public partial class ELVENOChart : UserControl
    {
        /// <summary>
        /// Shows one part of a loaded session on a side of the chart (SIDE0 the main file, SIDE1
        /// the compared one): every managed channel becomes a series, or, with selectChannels,
        /// the channels picked in the channel selector (whose data is then read, for a part read
        /// as structure only). Returns false when nothing could be shown. The caller sets the
        /// side count and starts the layouts.
        /// </summary>
        public bool LoadPartData(Form ownerForm, SessionClass session, int sessionIndex, PartClass part, int partIndex, CommonEnums.SIDE side, bool selectChannels)
        {
            if (part == null || part.Channels == null)
                return false;
            int s = side == CommonEnums.SIDE.COMPARED ? 1 : 0;
            side = s == 0 ? CommonEnums.SIDE.MAIN : CommonEnums.SIDE.COMPARED;
            List<int> channels = new List<int>();
            if (s == 0)
                MainLogFilePartChanellCount = 0;
            else
                ComparedLogFilePartChanellCount = 0;
            CollectManagedChannels(side, part, part.Channels.Rows.Count, ref channels);
            if (selectChannels)
            {
                using (TimeRangeSelector selector = new TimeRangeSelector(part, partIndex, int.Parse(SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("MaximumPointCount", "50000000").settingValue)))
                {
                    if (selector.ShowDialog(ownerForm) != DialogResult.OK)
                        return false;
                    channels = selector.DialogSelectedChannelTabelIndexes ?? new List<int>();
                    if (!part.dataHaveAlreadyBeenRead && !part.LoadFromMDF(ownerForm, false, session.FileName, true, channels, selector.FullSelection))
                        return false;
                }
            }
            if (channels.Count == 0)
                return false;

            if (s == 0)
                MainPart = part;
            else
                ComparedPart = part;
            ChartName[s] = session.FileName;
            SessionIndex[s] = sessionIndex;
            PartIndex[s] = partIndex;
            SessionHeader[s] = part.IntestazioneParte;
            PartDescription[s] = session.DescrizioneSessione ?? "";
            PartPRBlockTextContent[s] = part.prBlockTextContentMiaSessione;
            PartStartDate[s] = part.DataInizioParte;
            PartMDFInfoParteIsFilled[s] = part.MDFInfoParteIsFilled;
            PartMDFInfoParte[s] = part.MDFInfoParte;

            SuperPreSeriesChange(false);
            // The side shows this part alone: what an earlier load put there goes.
            ClearSeriesGroup(side, "");
            Duration[s] = part.Duration;
            int colorIndex = SeriesData.Count();
            // With the date axis on, the times are put at the main part's start date, as the date axis
            // menu does to the series already shown.
            double dateOffset = 0d;
            if (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("DateAxis", false).settingValue == bool.TrueString)
            {
                mainChart.ViewXY.XAxes[0].ValueType = AxisValueType.DateTime;
                overviewChart.ViewXY.XAxes[0].ValueType = AxisValueType.DateTime;
                OffsetTimeFromSecondsToDate(ref dateOffset, MainPart);
            }
            foreach (int channel in channels)
            {
                double[] times = new double[0];
                double[] values = new double[0];
                part.CanaleTempi[channel].GetValues(ref times);
                for (int i = 0; i < times.Length; i++)
                    times[i] += dateOffset;
                part.CoordinatePuntiCanale[channel].GetValues(ref values);
                SimpleSeriesDataClass d = SeriesManager.FromPartChannel(part, channel, side, ProjectLibrary.GetColorFromIndex(colorIndex++, side));
                if (values.Length > 0)
                {
                    // The saved range may be empty (0..0): the series then spans its own values.
                    double min = double.MaxValue, max = double.MinValue;
                    foreach (double v in values) { if (v < min) min = v; if (v > max) max = v; }
                    d.MinimumValue = min;
                    d.MaximumValue = max;
                    if (Math.Abs(d.Maximum - d.Minimum) < 1e-12) { d.Minimum = min; d.Maximum = max > min ? max : min + 1; }
                }
                if (!AddSeries(Guid.NewGuid().ToString(), times, values, 0, d.OriginalPartIndex, d.Side, d.ZeroBasedSegment, d.ChannelFactoryName, d.ChannelDisplayName, d.DeviceName, d.IDSymbol, d.Unit, d.Format, d.EFIID, d.Size, d.Gain1, d.Offset1, d.Gain2, d.Offset2, d.Gain3, d.Offset3, d.Signed, d.IsFloat, d.Minimum, d.Maximum, d.MinimumValue, d.MaximumValue, d.SamplingRateIsVariable, d.AverageSamplingRate, d.MinimumSamplingRate, d.MaximumSamplingRate, d.LinePenWidth, d.LineType, true, d.SeriesVisible, d.AxisVisible, d.SeriesColor, "", 0d, 0, 0d, 0, 0d, 0, 0d, 0, 0d, 0d))
                {
                    break;
                }
            }

            RecalcActiveChannelCount();
            UpdateSeriesDataGrid(true);
            RisistemazioneAssiY();
            RicalcoloLimitiX(side);
            RisistemazioneCursoriAlCentroDellAsseX(side);
            // The first cursor shows with the first part on the chart (the second follows the cursor count).
            primaryCursor.Visible = OverviewCursorA.Visible = true;
            FixYAxesPositionMainChart_WithoutMainChartUpdate();
            SuperPostSeriesChange();
            RegenChartSeriesAndAxesVisibility_WithChartUpdate();
            SetSeriesSegment();
            return GetSeriesCount() > 0;
        }
    }
}
