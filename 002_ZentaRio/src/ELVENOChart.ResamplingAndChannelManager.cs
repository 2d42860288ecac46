/*
 * Resamples file channels onto uniform time grids, and converts chart series to the highest
 * sampling rate on the main side. It also handles the dialog that edits the chart's series and the
 * compact/expand toggles of the grid. ResampleChannels picks a new rate, either a standard rate
 * chosen by FindNextTimeStep (which parses a text list through RegexMatchValues and RegexReplace)
 * or a whole-millisecond period. It then builds the grid, snaps band limits to it, and fills grid
 * points by matching or interpolating source samples. SamplignTimesAreAlignedCode and
 * ConvertToMaximumFrequency both take the managed, visible MAIN series with the highest maximum
 * sampling rate as reference: the first checks other series' edge times against its time axis, and
 * the second interpolates them onto it. ManageFileChannels shows a SeriesManager dialog whose
 * accept handler removes, adds and updates series, then refreshes counts, axes and layouts.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Globalization;
using LandaVik;
using ElneTix;
using System.IO;
using System.Drawing;
using Microsoft.VisualBasic;
using static ElneTix.CommonEnums;

namespace ZentaRio
{
    public partial class ELVENOChart : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Returns true when newTimeChannel and every entry of newValueChannels hold the new grid;
        /// otherwise it returns false. All failures after the first two checks show message 51
        /// first. newValueChannels must be a non-null dictionary on entry, because entries are
        /// assigned through its indexer; each key of valueChannels gets a fresh channel, replacing
        /// any existing entry with that key. Each value channel must hold at least sampleCount
        /// samples, and the first sample of timeChannel fixes where the grid starts.
        /// </summary>
        private bool ResampleChannels(System.Int32 sampleCount, System.Double duration, System.Double samplingRate, System.Boolean roundToMilliseconds, ref System.Double newSamplingRate, ElneTix.MemoryBasedChannel timeChannel, ref ElneTix.MemoryBasedChannel newTimeChannel, System.Collections.Generic.Dictionary<System.String, ElneTix.MemoryBasedChannel> valueChannels, ref System.Collections.Generic.Dictionary<System.String, ElneTix.MemoryBasedChannel> newValueChannels, ref System.Collections.Generic.List<ElneTix.BandClass> firstBands, ref System.Collections.Generic.List<ElneTix.BandClass> secondBands)
        {
            // First grid index of the current run of grid points that no source sample matched; it
            // is only meaningful while inGap is true.
            int gapStart;

            bool inGap;

            // Bounds the copy of each source channel, while the matching loop uses the time
            // channel's own length.
            int count;

            // Grid spacing, the reciprocal of newSamplingRate.
            double step;

            // Half the spacing: a source sample is used for a grid point when it lies within half
            // a step of it.
            double halfStep;

            int newCount;

            // Offset of the last grid point from the start time; it is also the upper clamp for
            // band limits.
            double lastOffset;

            double[] times;

            // Source samples as [channel, sample], with channels in the enumeration order of
            // valueChannels.
            double[,] values;

            // Resampled values as [channel, grid point], in the same channel order as values.
            double[,] newValues;

            double[] newTimes;

            double startTime;

            int startIndex; int sourceIndex; int targetIndex;

            gapStart = 0;

            inGap = false;

            count = sampleCount;

            // A zero duration and an empty input both fail quietly, without the message box used
            // by the later failures.
            if (duration == 0)
            {
                return false;
            }

            if (count > 0)
            {
                newSamplingRate = samplingRate;
                // Snaps the incoming rate either to the standard table or, when
                // roundToMilliseconds is set, to the rate whose period is a whole number of
                // milliseconds.
                if (!roundToMilliseconds)
                {
                    // Standard rates, each double the one before, from 1.5625 up to 200.
                    System.Double[] standardRates = null;
                    System.Array.Resize(ref standardRates, 8);
                    standardRates[0] = 1.5625;
                    standardRates[1] = 3.125;
                    standardRates[2] = 6.25;
                    standardRates[3] = 12.5;
                    standardRates[4] = 25;
                    standardRates[5] = 50;
                    standardRates[6] = 100;
                    standardRates[7] = 200;

                    // Walks the table from the highest rate down, so the text lists rates in
                    // descending order, each followed by "; "; the scan in FindNextTimeStep
                    // depends on that order.
                    int rateIndex = 7;
                    string ratesText = "";
                    while (rateIndex >= 0)
                    {
                        string entry = ratesText + StringModule.NUM_to_STRINGA_decimali_significativi(standardRates[rateIndex], TimeAndFrequencyStaticClass.tolleranzaTempiCifre, ".") + "; ";
                        ratesText = entry;
                        rateIndex += -1;
                    }
                    // Trim removes only the final space and leaves the closing ';', which the
                    // pattern in RegexMatchValues needs in order to match the last rate.
                    ratesText = ratesText.Trim();

                    // Rounds up to the nearest standard rate not below the current one, capped at
                    // 200: 30 becomes 50, 25 stays 25, 300 becomes 200 and 1 becomes 1.5625.
                    newSamplingRate = FindNextTimeStep(newSamplingRate, ratesText);
                }
                else
                {
                    // Convert.ToInt32 rounds the period to the nearest whole millisecond (halves
                    // go to even), and the rate is rebuilt from it. For example, 150 gives 6.67
                    // ms, rounded to 7, so the new rate is about 142.857; 300 gives 3 ms and about
                    // 333.33.
                    int millisecondsPerSample = System.Convert.ToInt32(1000 / samplingRate);
                    newSamplingRate = 1000d / millisecondsPerSample;
                }
            }
            else
            {
                return false;
            }

            step = 1 / newSamplingRate;
            halfStep = 1 / (newSamplingRate * 2);

            // Number of grid points that fit in duration, counting both ends: duration 10 at rate
            // 50 gives step 0.02 and 10 / 0.02 + 1 = 501 points, the last at offset 10.
            newCount = (System.Int32)(duration / step) + 1;
            lastOffset = step * (newCount - 1);

            // Floating-point error can put the last point slightly past duration. Dropping points
            // until it fits keeps every grid time within the source span.
            while (lastOffset > duration)
            {
                newCount = newCount - 1;
                lastOffset = step * (newCount - 1);
            }

            times = new double[0];
            // Newly created channels already sit in newValueChannels when a later step here fails
            // and returns false.
            if (!timeChannel.GetValues(ref times))
            {
                System.String[] messageParameters = null;
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, MsgBoxStyle.OkOnly, 51, messageParameters);
                return false;
            }

            values = new double[0, 0];
            // One row per value channel and one column per source sample.
            if (!ProjectLibrary.ResizeArray(ref values, valueChannels.Count, count))
            {
                System.String[] messageParameters = null;
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, MsgBoxStyle.OkOnly, 51, messageParameters);
                return false;
            }
            for (int channelIndex = 0; channelIndex < valueChannels.Count; channelIndex++)
            {
                System.Double[] channelValues = new double[0];

                // Only the first count samples of each channel are copied. Channel order is the
                // dictionary's enumeration order, the same order used when the results are written
                // back.
                valueChannels.ElementAt(channelIndex).Value.GetValues(ref channelValues);
                for (int sampleIndex = 0; sampleIndex < count; sampleIndex++)
                {
                    values[channelIndex, sampleIndex] = channelValues[sampleIndex];
                }
            }

            newValues = new double[0, 0];
            if (!ProjectLibrary.ResizeArray(ref newValues, valueChannels.Count, newCount))
            {
                System.String[] messageParameters = null;
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, MsgBoxStyle.OkOnly, 51, messageParameters);
                return false;
            }

            foreach (System.String key in valueChannels.Keys)
            {
                newValueChannels[key] = new ElneTix.MemoryBasedChannel(newCount);
            }

            newTimeChannel = new ElneTix.MemoryBasedChannel(newCount);
            newTimes = new double[0];
            // ResizeArray is relied on to give newTimes one slot per grid point, since the loop
            // below writes newCount entries into it.
            if (!newTimeChannel.ResizeArray(ref newTimes))
            {
                System.String[] messageParameters = null;
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, MsgBoxStyle.OkOnly, 51, messageParameters);
                return false;
            }

            // The grid starts at the first source time, so newTimes[i] = startTime + i * step:
            // with start 5 and step 0.02, index 3 is 5.06.
            startTime = System.Convert.ToDouble(times.GetValue(0));
            for (int i = 0; i < newCount; i++)
            {
                newTimes[i] = startTime + (step * System.Convert.ToDouble(i));
            }

            // Null band lists are skipped. Band limits are snapped to the nearest grid point and
            // clamped to the last one; only the upper end is clamped. Example: start 0, step 0.02,
            // a band start of 0.031 is 1.55 steps, rounded to 2, so it becomes 0.04.
            if (firstBands != null)
            {
                for (int bandIndex = 0; bandIndex < firstBands.Count; bandIndex++)
                {
                    ElneTix.BandClass band = firstBands[bandIndex];
                    band.StartValue = startTime + (System.Math.Round((band.StartValue - startTime) / step) * step);
                    if (band.StartValue > startTime + lastOffset)
                    {
                        band.StartValue = startTime + lastOffset;
                    }
                    band.EndValue = startTime + (System.Math.Round((band.EndValue - startTime) / step) * step);
                    if (band.EndValue > startTime + lastOffset)
                    {
                        band.EndValue = startTime + lastOffset;
                    }
                    // Writing the band back keeps the change even if BandClass is a value type.
                    firstBands[bandIndex] = band;
                }
            }
            // Same snapping and upper clamp as for the first band list.
            if (secondBands != null)
            {
                for (int bandIndex = 0; bandIndex < secondBands.Count; bandIndex++)
                {
                    ElneTix.BandClass band = secondBands[bandIndex];
                    band.StartValue = startTime + (System.Math.Round((band.StartValue - startTime) / step) * step);
                    if (band.StartValue > startTime + lastOffset)
                    {
                        band.StartValue = startTime + lastOffset;
                    }
                    band.EndValue = startTime + (System.Math.Round((band.EndValue - startTime) / step) * step);
                    if (band.EndValue > startTime + lastOffset)
                    {
                        band.EndValue = startTime + lastOffset;
                    }
                    secondBands[bandIndex] = band;
                }
            }



            // The first grid point coincides with the first source time, so its values are copied
            // directly and the matching loop starts at index 1 on both sides. This also keeps
            // gapStart at least 1, so gapStart - 1 is always a valid anchor for interpolation.
            for (int channelIndex = 0; channelIndex < valueChannels.Count; channelIndex++)
            {
                newValues[channelIndex, 0] = values[channelIndex, 0];
            }

            {
                int baseIndex = 0;
                startIndex = baseIndex + 1;
                sourceIndex = baseIndex + 1;
                targetIndex = startIndex;

                // Advances the grid by one target point per pass, while sourceIndex moves only
                // after a match, so each source sample fills at most one grid point. Unmatched
                // grid points form a gap, which is filled by linear interpolation once the next
                // match or the end is reached.
                while (true)
                {
                    double gapStartTime; double gapEndTime; double gapStartValue; double intercept; double slope;

                    // A source sample matches the target when it lies in [target - halfStep -
                    // 1E-05, target + halfStep). With step 0.02, target 0.04 accepts source times
                    // from 0.02999 up to, but not including, 0.05.
                    if ((System.Double)times.GetValue(sourceIndex) < (System.Convert.ToDouble(newTimes.GetValue(targetIndex)) + halfStep) && System.Convert.ToDouble(newTimes.GetValue(targetIndex)) - halfStep <= (System.Double)times.GetValue(sourceIndex) + 1E-05)
                    {
                        for (int channelIndex = 0; channelIndex < valueChannels.Count; channelIndex++)
                        {
                            newValues[channelIndex, targetIndex] = values[channelIndex, sourceIndex];
                        }
                        // Closing a gap: each missing point is placed on the straight line through
                        // the value before the gap (gapStart - 1) and the value just written at
                        // targetIndex. Values 1 at time 0 and 3 at time 0.04 give slope 50 and
                        // intercept 1, so the point at 0.02 becomes 2.
                        if (inGap == true)
                        {
                            inGap = false;
                            for (int gapIndex = gapStart; gapIndex <= targetIndex - 1; gapIndex++)
                            {
                                for (int channelIndex = 0; channelIndex < valueChannels.Count; channelIndex++)
                                {
                                    gapEndTime = (System.Double)newTimes.GetValue(targetIndex);
                                    gapStartTime = (System.Double)newTimes.GetValue(gapStart - 1);
                                    System.Double gapEndValue = newValues[channelIndex, targetIndex];
                                    gapStartValue = newValues[channelIndex, gapStart - 1];
                                    slope = (gapEndValue - gapStartValue) / (gapEndTime - gapStartTime);
                                    intercept = gapStartValue - (gapStartTime * slope);
                                    newValues[channelIndex, gapIndex] = (slope * ((System.Double)(newTimes.GetValue(gapIndex)))) + intercept;
                                }
                            }
                        }

                        // inserita la seguente condizione per non superare la capienza di linee uscendo dal while prematuramente
                        if (sourceIndex + 1 < timeChannel.GetArrayLength())
                        {
                            // At the last source sample the index stays put, so later targets keep
                            // comparing against that sample.
                            sourceIndex += 1;
                        }
                    }
                    else
                    {
                        // Only the first unmatched point of a run records gapStart; later ones
                        // just extend the gap.
                        if (!inGap)
                        {
                            gapStart = targetIndex;
                            inGap = true;
                        }
                    }

                    // Stops at the grid point that lies within the time tolerance of the last
                    // source time, or whose next point would pass it. The grid loop therefore ends
                    // by time rather than by newCount.
                    if (System.Math.Abs(System.Convert.ToDouble(newTimes.GetValue(targetIndex)) - (System.Double)(times.GetValue(timeChannel.GetArrayLength() - 1))) < TimeAndFrequencyStaticClass.GetTolleranzaTempi() || (System.Convert.ToDouble(newTimes.GetValue(targetIndex)) + step) > (System.Double)times.GetValue(timeChannel.GetArrayLength() - 1))
                    {
                        // A gap still open at the end is interpolated toward the last source
                        // sample's own time and value, not toward a grid point, and the stopping
                        // target takes the values at sourceIndex.
                        if (inGap)
                        {
                            inGap = false;
                            for (int gapIndex = gapStart; gapIndex <= targetIndex - 1; gapIndex++)
                            {
                                for (int channelIndex = 0; channelIndex < valueChannels.Count; channelIndex++)
                                {
                                    gapEndTime = (System.Double)times.GetValue(timeChannel.GetArrayLength() - 1);
                                    gapStartTime = (System.Double)newTimes.GetValue(gapStart - 1);
                                    System.Double gapEndValue = values[channelIndex, timeChannel.GetArrayLength() - 1];
                                    gapStartValue = newValues[channelIndex, gapStart - 1];
                                    slope = (gapEndValue - gapStartValue) / (gapEndTime - gapStartTime);
                                    intercept = gapStartValue - (gapStartTime * slope);
                                    newValues[channelIndex, gapIndex] = (slope * (System.Double)(newTimes.GetValue(gapIndex))) + intercept;
                                }
                            }

                            for (int channelIndex = 0; channelIndex < valueChannels.Count; channelIndex++)
                            {
                                newValues[channelIndex, targetIndex] = values[channelIndex, sourceIndex];
                            }
                        }
                        break;
                    }

                    targetIndex += 1;

                }
            }


            // Results are written only after the whole grid is filled: the time channel first,
            // then each value channel in the same order as values and newValues.
            if (!newTimeChannel.SetValues(newTimes))
            {
                System.String[] messageParameters = null;
                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, MsgBoxStyle.OkOnly, 51, messageParameters);
                return false;
            }
            for (int channelIndex = 0; channelIndex < valueChannels.Count; channelIndex++)
            {
                System.String key = valueChannels.ElementAt(channelIndex).Key;
                System.Double[] channelValues = new double[0];
                // As with newTimes, ResizeArray is relied on to size channelValues for newCount
                // entries.
                newValueChannels[key].ResizeArray(ref channelValues);
                for (int sampleIndex = 0; sampleIndex < newCount; sampleIndex++)
                {
                    channelValues[sampleIndex] = newValues[channelIndex, sampleIndex];
                }
                if (!newValueChannels[key].SetValues(channelValues))
                {
                    System.String[] messageParameters = null;
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, MsgBoxStyle.OkOnly, 51, messageParameters);
                    return false;
                }
            }

            return true;
        }
        /// <summary>
        /// Returns the smallest candidate not below value, from a ';'-separated list that must be
        /// in descending order; a value below every candidate returns the last, smallest one. With
        /// 200;100;50;25 and value 30, the scan passes 200, 100 and 50, stops at 25 (index 3) and
        /// returns index 2, which is 50. An equal candidate is not below value, so 25 returns 25.
        /// </summary>
        private System.Double FindNextTimeStep(System.Double value, System.String candidates)
        {
            System.String[] steps = null;

            int index = 0;

            // Splits the list into trimmed number strings without their ';'; steps stays null if
            // nothing matches.
            RegexMatchValues("[0-9\\. ]*", ";", candidates, ref steps, false);

            if (steps != null)
            {
                index = 0;
                while (index < steps.Length)
                {
                    // A value above every candidate stops at index 0, and the first (highest)
                    // candidate is then returned.
                    if (System.Convert.ToDouble(steps.GetValue(index)) - value < 0)
                    {
                        break;
                    }

                    index += 1;
                }
            }

            return System.Convert.ToDouble(steps.GetValue(System.Math.Max(index - 1, 0)));
        }

        #region Verifica che il tempo dei campioni nei nuovi file siano allineati partendo dal tempo zero

        // Verifica che il tempo dei campioni nei nuovi file siano allineati partendo dal tempo zero
        public bool SamplignTimesAreAlignedCode()
        {
            // With no sessions open there is nothing to compare, so alignment is reported as true.
            if (SessionAndPartStaticClass.Sessioni_Apertura_Main == null)
            {
                return true;
            }

            // Nel caso entri in gioco i grezzi beep non li converto per L'allineamento al sampling rate massimo
            // dato che essi hanno un sampling rate costante

            try
            {
                // Only the file of the main session at SessionIndex[0] is inspected; any exception
                // while reading it is swallowed and the check goes on.
                string tempType = Path.GetExtension(SessionAndPartStaticClass.Sessioni_Apertura_Main[SessionIndex[0]].FileName).ToUpper();
                if (tempType == ".ETL" || tempType == ".EBL")
                {
                    return true;
                }
            }
            catch
            {
            }

            Dictionary<string, SimpleSeriesDataClass> seriesDataList = SeriesData.GetACopyOfPrivateDictionary();

            double maxSamplingRate = 0;
            string maxSamplingRateSeriesGUID = "";
            // Reference series: the managed, visible MAIN-side series with the highest maximum
            // sampling rate. On ties the first one found wins, because only a strictly larger rate
            // replaces it.
            foreach (string seriesGUID in seriesDataList.Keys)
            {
                if (SeriesData.GetManaged(seriesGUID) && SeriesData.GetSeriesVisible(seriesGUID) && SeriesData.GetSide(seriesGUID) == SIDE.MAIN)
                {
                    double actValue = SeriesData.GetMaximumSamplingRate(seriesGUID);
                    if (actValue > maxSamplingRate)
                    {
                        maxSamplingRate = actValue;
                        maxSamplingRateSeriesGUID = seriesGUID;
                    }
                }
            }
            // No eligible series, or none with a positive rate, counts as not aligned.
            if (maxSamplingRate == 0)
            {
                return false;
            }

            double[] timesOfSampling = GetChartXValuesFromGUID(mainChart, maxSamplingRateSeriesGUID);
            if (SeriesData.GetXValuesCount(maxSamplingRateSeriesGUID) == 0)
            {
                return false;
            }

            // Controllo che i primi valori dei tempi dii ogni serie combacino con i tempi del canale a sampling rate massimo
            foreach (string seriesGUID in seriesDataList.Keys)
            {
                if (SeriesData.GetManaged(seriesGUID) && SeriesData.GetSeriesVisible(seriesGUID) && SeriesData.GetSide(seriesGUID) == SIDE.MAIN && seriesGUID != maxSamplingRateSeriesGUID)
                {
                    double[] currentSerieTimes = GetChartXValuesFromGUID(mainChart, seriesGUID);
                    // Checks up to the first three times of every other eligible series; a shorter
                    // series checks all its times, and an empty one passes.
                    int fromStartMaxSerieTimesLength = 3;
                    if (fromStartMaxSerieTimesLength > currentSerieTimes.Length)
                    {
                        fromStartMaxSerieTimesLength = currentSerieTimes.Length;
                    }
                    for (int i = 0; i < fromStartMaxSerieTimesLength; i++)
                    {
                        bool foundEqual = false;
                        // Searches the reference times from the start. The equality test runs
                        // before the j == 1000 check, so indices 0 to 1000 are tried, and a time
                        // not found there fails the whole check even if it occurs later.
                        for (int j = 0; j < timesOfSampling.Length; j++)
                        {
                            if (GallaNor.MathModule.UguaglianzaTollerante(currentSerieTimes[i], timesOfSampling[j], TimeAndFrequencyStaticClass.GetTolleranzaTempi()))
                            {
                                foundEqual = true;
                                break;
                            }
                            if (j == 1000)
                            {
                                return false;
                            }
                        }
                        if (!foundEqual)
                        {
                            return false;
                        }
                    }

                    // Next come the last three times at most, each searched backwards through the
                    // last 1001 reference times; for series shorter than three entries the start
                    // and end windows overlap.
                    int fromEndMaxSerieTimesIndex = currentSerieTimes.Length - 3;
                    if (fromEndMaxSerieTimesIndex < 0)
                    {
                        fromEndMaxSerieTimesIndex = 0;
                    }
                    for (int i = currentSerieTimes.Length - 1; i >= fromEndMaxSerieTimesIndex; i += -1)
                    {
                        bool foundEqual = false;
                        for (int j = timesOfSampling.Length - 1; j >= 0; j += -1)
                        {
                            if (GallaNor.MathModule.UguaglianzaTollerante(currentSerieTimes[i], timesOfSampling[j], TimeAndFrequencyStaticClass.GetTolleranzaTempi()))
                            {
                                foundEqual = true;
                                break;
                            }
                            if (j == timesOfSampling.Length - 1000)
                            {
                                return false;
                            }
                        }
                        if (!foundEqual)
                        {
                            return false;
                        }
                    }
                }
            }

            // True only when every checked time of every other eligible series matched some
            // reference time within the time tolerance.
            return true;
        }

        #endregion

        #region Converte i campioni alle frequenza massima di tutti i canali del main

        /// <summary>
        /// Resamples every other eligible MAIN series onto the reference series' time axis by
        /// linear interpolation, then rebuilds the chart state. Returns false when there is no
        /// reference series or it has no times. On those early returns SuperPreSeriesChange has
        /// already run and SuperPostSeriesChange has not.
        /// </summary>
        public bool ConvertToMaximumFrequency()
        {

            SuperPreSeriesChange(false);

            Dictionary<string, SimpleSeriesDataClass> seriesDataList = SeriesData.GetACopyOfPrivateDictionary();

            double maxSamplingRate = 0;
            string maxSamplingRateSeriesGUID = "";
            foreach (string seriesGUID in seriesDataList.Keys)
            {
                if (SeriesData.GetManaged(seriesGUID) && SeriesData.GetSeriesVisible(seriesGUID) && SeriesData.GetSide(seriesGUID) == SIDE.MAIN)
                {
                    double actValue = SeriesData.GetMaximumSamplingRate(seriesGUID);
                    if (actValue > maxSamplingRate)
                    {
                        maxSamplingRate = actValue;
                        maxSamplingRateSeriesGUID = seriesGUID;
                    }
                }
            }
            if (maxSamplingRate == 0)
            {
                return false;
            }

            double[] timesOfSampling = GetChartXValuesFromGUID(mainChart, maxSamplingRateSeriesGUID);
            int timesOfSamplingLength = timesOfSampling.Length;
            if (timesOfSamplingLength == 0)
            {
                return false;
            }

            // Every series in the dictionary, not only the eligible ones, has its stair types
            // replaced: the three stair line variants become Line and the three stair area
            // variants become Area.
            foreach (string seriesGUID in seriesDataList.Keys)
            {
                if (SeriesData.GetLineType(seriesGUID) == (int)LineType.LineStairs ||
                    SeriesData.GetLineType(seriesGUID) == (int)LineType.LineStairsMidpoint ||
                    SeriesData.GetLineType(seriesGUID) == (int)LineType.LineStairsInverted)
                {
                    int actualLineType = SeriesData.GetLineType(seriesGUID);
                    ApplySeriesLineType(seriesGUID, actualLineType, (int)LineType.Line);
                }
                else
                {
                    if (SeriesData.GetLineType(seriesGUID) == (int)LineType.AreaStairs ||
                        SeriesData.GetLineType(seriesGUID) == (int)LineType.AreaStairsMidpoint ||
                        SeriesData.GetLineType(seriesGUID) == (int)LineType.AreaStairsInverted)
                    {
                        int actualLineType = SeriesData.GetLineType(seriesGUID);
                        ApplySeriesLineType(seriesGUID, actualLineType, (int)LineType.Area);
                    }
                }
            }

            // One try covers the whole loop. The first exception is only printed and stops the
            // remaining conversions, leaving series already converted as they are, while the
            // refresh calls below still run.
            try {
                foreach (string seriesGUID in seriesDataList.Keys)
                {
                    if (SeriesData.GetManaged(seriesGUID) && SeriesData.GetSeriesVisible(seriesGUID) && SeriesData.GetSide(seriesGUID) == SIDE.MAIN)
                    {
                        double srAveValue = SeriesData.GetMaximumSamplingRate(seriesGUID);
                        // Series whose rate already equals the reference within the tolerance are
                        // left untouched.
                        if (System.Math.Abs(maxSamplingRate - srAveValue) > TimeAndFrequencyStaticClass.GetTolleranzaTempi())
                        {
                            // Whole ratio between the rates: reference 100 and series 25 give 4
                            // output points per source interval.
                            int multValue = (int)System.Math.Round(maxSamplingRate / srAveValue);

                            // Samples are placed by index, not by time, so the result lines up
                            // with timesOfSampling only when the series starts at the same time
                            // and the rate ratio is whole. SamplignTimesAreAlignedCode checks the
                            // start and end times this depends on.
                            double[] currentSerieTimes = GetChartXValuesFromGUID(mainChart, seriesGUID);
                            double[] currentSerieValues = GetYValuesFromGUID(mainChart, seriesGUID);

                            double[] newYValues = new double[timesOfSamplingLength];
                            for (int j = 0; j < newYValues.Length; j++)
                            {
                                newYValues[j] = currentSerieTimes[0];
                            }
                            // Each source interval i writes its own value plus multValue - 1
                            // evenly spaced points toward value i + 1: with multValue 4, 10
                            // followed by 18 yields 10, 12, 14, 16. Writing stops when the
                            // reference length is reached.
                            int yCounter = -1;
                            for (int i = 0; i < currentSerieTimes.Length - 1; i++)
                            {
                                yCounter += 1;
                                if (yCounter > timesOfSamplingLength - 1)
                                {
                                    break;
                                }
                                newYValues[yCounter] = currentSerieValues[i];

                                double addValue = (currentSerieValues[i + 1] - currentSerieValues[i]) / multValue;
                                for (int j = 1; j < multValue; j++)
                                {
                                    yCounter += 1;
                                    if (yCounter > timesOfSamplingLength - 1)
                                    {
                                        break;
                                    }
                                    newYValues[yCounter] = currentSerieValues[i] + addValue * j;
                                }
                            }
                            // Any slots past the last one written take the last source value,
                            // including the slot for the final source sample, so a series that
                            // ends early is held flat to the end.
                            yCounter += 1;
                            for (int j = yCounter; j < timesOfSamplingLength; j++)
                            {
                                newYValues[j] = currentSerieValues[currentSerieValues.Length - 1];
                            }

                            // The new points replace the series data. All three rates are set to
                            // the reference rate, so a repeated call skips this series.
                            SetFilteredPoints(seriesGUID, newYValues, timesOfSampling, 0, SeriesData.GetSide(seriesGUID));
                            ClearSeriesData(seriesGUID);
                            AppendPoints(seriesGUID, timesOfSampling, newYValues);


                            SeriesData.SetAverageSamplingRate(seriesGUID, maxSamplingRate);
                            SeriesData.SetMinimumSamplingRate(seriesGUID, maxSamplingRate);
                            SeriesData.SetMaximumSamplingRate(seriesGUID, maxSamplingRate);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message);
            }

            // The refresh runs in this order: counts and grid, Y-axis layout, X limits and
            // cursors, Y-axis positions. SuperPostSeriesChange then closes the change opened by
            // SuperPreSeriesChange, before visibility is regenerated with a chart update.
            RecalcActiveChannelCount();
            UpdateSeriesDataGrid(true);
            RisistemazioneAssiY(); // Sistema layout grafiche
            RicalcoloLimitiX(SIDE.MAIN);
            RisistemazioneCursoriAlCentroDellAsseX(SIDE.MAIN);
            FixYAxesPositionMainChart_WithoutMainChartUpdate();
            SuperPostSeriesChange();
            RegenChartSeriesAndAxesVisibility_WithChartUpdate();

            Array.Resize(ref XValuesBuffer, 0);

            return true;
        }
        #endregion

        /// <summary>
        /// Collects each match of pattern followed by separator, trimmed and, unless keepSeparator
        /// is set, with every separator occurrence removed: "200; 100; 1.5625;" gives 200, 100 and
        /// 1.5625. results is replaced only when at least one match exists, and any exception
        /// leaves it as it was. Pattern and separator are both regular expressions, matched
        /// ignoring case.
        /// </summary>
        private void RegexMatchValues(string pattern, string separator, string input, ref string[] results, bool keepSeparator)
        {
            try
            {
                System.Text.RegularExpressions.Regex regex = new System.Text.RegularExpressions.Regex(pattern + separator, System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                List<string> matches = new List<string>();
                foreach (System.Text.RegularExpressions.Match match in regex.Matches(input))
                {
                    if (!keepSeparator)
                    {
                        matches.Add(RegexReplace(separator, "", match.Value).Trim());
                    }
                    else
                    {
                        matches.Add(match.Value.Trim());
                    }
                }
                if (matches.Count > 0)
                {
                    results = matches.ToArray();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Replaces every match of pattern in input, ignoring case; RegexMatchValues uses it to
        /// strip the separator from each match.
        /// </summary>
        private string RegexReplace(string pattern, string replacement, string input)
        {
            System.Text.RegularExpressions.Regex regex = new System.Text.RegularExpressions.Regex(pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase);
            return regex.Replace(input, replacement);
        }

        // >>> Gestione Canali File (Gestione Generale) <<<
        // >>> - Validazione nomi canali su file
        // >>> - Modifica nomi serie su file
        // >>> - Modifica limiti e unità di misura serie su file

        #region Form Gestione canali file

        // Visualizza la schermata di gestione dei file
        public void ManageFileChannels()
        {
            SaveAllLayoutIfChanged();


            // With the date axis setting on, part times are converted to seconds for the dialog
            // and back afterwards. Handlers raised while the modal dialog is open therefore see
            // the parts in seconds.
            bool convertDateAxis = SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("DateAxis", false).settingValue == bool.TrueString;

            if (convertDateAxis)
            {
                OffsetTimeFromDateToSecondsForAllParts();
            }


            // The dialog gets the current parts, series data and channel counts; its accept and
            // discard events drive the updates.
            SeriesManager seriesManager = new SeriesManager(MainPart, ComparedPart, SeriesData, LoadedFileCount, MainLogFilePartActiveChanellCount, MainLogFilePartChanellCount, ComparedLogFilePartActiveChanellCount, ComparedLogFilePartChanellCount, "");
            seriesManager.AcceptedChangesEvent += new System.EventHandler(OnSeriesChangesAccepted);
            seriesManager.DiscardedChangesEvent += new System.EventHandler(OnSeriesChangesDiscarded);
            seriesManager.ShowDialog(this);
            seriesManager.Dispose();



            if (convertDateAxis)
            {
                OffsetTimeFromSecondsToDateForAllParts();
            }


            // Runs whether the changes were accepted or discarded.
            OnDataRefreshed();
        }

        /// <summary>
        /// Brings SeriesData and both charts in line with the dialog's modified series list in
        /// three passes: remove series missing from it, add series not yet present, then apply
        /// settings to every listed series, which by then includes the ones just added. It finishes
        /// by recounting channels, refreshing axes and cursors, recomputing segments, reloading
        /// group layout files and re-enabling the control.
        /// </summary>
        private void OnSeriesChangesAccepted(System.Object sender, System.EventArgs e)
        {
            SeriesManager seriesManager = (SeriesManager)(sender);

            SuperPreSeriesChange(false);

            // Cancellazione vecchie serie
            bool firstCancelGo = false;
            // After each removal the scan restarts on a fresh copy of the dictionary, so each pass
            // sees SeriesData as ClearSeriesGroup left it; the loop ends once a full pass removes
            // nothing.
            do
            {
                firstCancelGo = false;
                foreach (string seriesGUID in SeriesData.GetACopyOfPrivateDictionary().Keys)
                {
                    if (!seriesManager.GetModifiedSeriesDataList().Keys.Contains(seriesGUID))
                    {
                        ClearSeriesGroup(SIDE.NONE, seriesGUID);
                        firstCancelGo = true;
                        break;
                    }
                }
            }
            while (firstCancelGo);


            // Aggiunta nuove serie
            foreach (string seriesGUID in seriesManager.GetModifiedSeriesDataList().Keys)
            {
                if (!SeriesData.KeyExists(seriesGUID))
                {
                    string seriesFormula = seriesManager.GetModifiedSeriesDataList()[seriesGUID].formula;
                    // A non-empty formula marks a calculated series: its points come from
                    // TryEvaluateFormulaSeries, which also returns the value range used as its
                    // limits.
                    if (seriesFormula != "")
                    {
                        double[] newTimesArray = new double[0];
                        double[] newValuesArray = new double[0];
                        double minTime = double.MaxValue;
                        double maxTime = double.MinValue;
                        double minValue = double.MaxValue;
                        double maxValue = double.MinValue;
                        if (TryEvaluateFormulaSeries(seriesFormula, ref newTimesArray, ref minTime, ref maxTime, ref newValuesArray, ref minValue, ref maxValue))
                        {
                            if (AddSeriesToCharts(seriesManager.GetModifiedSeriesDataList()[seriesGUID].Side, seriesGUID, newTimesArray, newValuesArray, 0, seriesManager.GetModifiedSeriesDataList()[seriesGUID], seriesManager.GetModifiedSeriesDataList()[seriesGUID].ChannelFactoryName, seriesManager.GetModifiedSeriesDataList()[seriesGUID].Unit, minValue, maxValue, seriesManager.GetModifiedSeriesDataList()[seriesGUID].SeriesColor, seriesManager.GetModifiedSeriesDataList()[seriesGUID].LinePenWidth, seriesManager.GetModifiedSeriesDataList()[seriesGUID].ZeroBasedSegment))
                            {
                                SeriesData.SetMinimum(seriesGUID, minValue);
                                SeriesData.SetMaximum(seriesGUID, maxValue);
                                SeriesData.SetMinimumValue(seriesGUID, minValue);
                                SeriesData.SetMaximumValue(seriesGUID, maxValue);
                            }
                            else
                            {
                                // Both failure paths show message 51 and go on to the next series.
                                string[] paramArray = null;
                                LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, MsgBoxStyle.OkOnly, 51, paramArray);
                            }
                        }
                        else
                        {
                            string[] paramArray = null;
                            LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, MsgBoxStyle.OkOnly, 51, paramArray);
                        }
                    }
                    else
                    {
                        // A file series reads its times and values from the part on its own side,
                        // at OriginalPartIndex.
                        int propPartIndex = seriesManager.GetModifiedSeriesDataList()[seriesGUID].OriginalPartIndex;
                        double[] newTimesArray = new double[0];
                        double[] newValuesArray = new double[0];

                        if (seriesManager.GetModifiedSeriesDataList()[seriesGUID].Side == SIDE.MAIN)
                        {
                            MainPart.CanaleTempi[propPartIndex].GetValues(ref newTimesArray);
                            MainPart.CoordinatePuntiCanale[propPartIndex].GetValues(ref newValuesArray);
                        }
                        else
                        {
                            ComparedPart.CanaleTempi[propPartIndex].GetValues(ref newTimesArray);
                            ComparedPart.CoordinatePuntiCanale[propPartIndex].GetValues(ref newValuesArray);
                        }

                        // If AddSeries fails, the loop stops and the remaining new series are not
                        // added; the settings pass below still runs.
                        if (!AddSeries(seriesGUID, newTimesArray, newValuesArray, 0, seriesManager.GetModifiedSeriesDataList()[seriesGUID].OriginalPartIndex, seriesManager.GetModifiedSeriesDataList()[seriesGUID].Side, seriesManager.GetModifiedSeriesDataList()[seriesGUID].ZeroBasedSegment, seriesManager.GetModifiedSeriesDataList()[seriesGUID].ChannelFactoryName, seriesManager.GetModifiedSeriesDataList()[seriesGUID].ChannelDisplayName, seriesManager.GetModifiedSeriesDataList()[seriesGUID].DeviceName, seriesManager.GetModifiedSeriesDataList()[seriesGUID].IDSymbol, seriesManager.GetModifiedSeriesDataList()[seriesGUID].Unit, seriesManager.GetModifiedSeriesDataList()[seriesGUID].Format, seriesManager.GetModifiedSeriesDataList()[seriesGUID].EFIID, seriesManager.GetModifiedSeriesDataList()[seriesGUID].Size, seriesManager.GetModifiedSeriesDataList()[seriesGUID].Gain1, seriesManager.GetModifiedSeriesDataList()[seriesGUID].Offset1, seriesManager.GetModifiedSeriesDataList()[seriesGUID].Gain2, seriesManager.GetModifiedSeriesDataList()[seriesGUID].Offset2, seriesManager.GetModifiedSeriesDataList()[seriesGUID].Gain3, seriesManager.GetModifiedSeriesDataList()[seriesGUID].Offset3, seriesManager.GetModifiedSeriesDataList()[seriesGUID].Signed, seriesManager.GetModifiedSeriesDataList()[seriesGUID].IsFloat, seriesManager.GetModifiedSeriesDataList()[seriesGUID].Minimum, seriesManager.GetModifiedSeriesDataList()[seriesGUID].Maximum, seriesManager.GetModifiedSeriesDataList()[seriesGUID].MinimumValue, seriesManager.GetModifiedSeriesDataList()[seriesGUID].MaximumValue, seriesManager.GetModifiedSeriesDataList()[seriesGUID].SamplingRateIsVariable, seriesManager.GetModifiedSeriesDataList()[seriesGUID].AverageSamplingRate, seriesManager.GetModifiedSeriesDataList()[seriesGUID].MinimumSamplingRate, seriesManager.GetModifiedSeriesDataList()[seriesGUID].MaximumSamplingRate, seriesManager.GetModifiedSeriesDataList()[seriesGUID].LinePenWidth, seriesManager.GetModifiedSeriesDataList()[seriesGUID].LineType, true, seriesManager.GetModifiedSeriesDataList()[seriesGUID].SeriesVisible, seriesManager.GetModifiedSeriesDataList()[seriesGUID].AxisVisible, seriesManager.GetModifiedSeriesDataList()[seriesGUID].SeriesColor, "", 0d, 0, 0d, 0, 0d, 0, 0d, 0, 0d, 0d))
                        {
                            break;
                        }
                    }
                }
            }


            // Fix serie già esistenti
            foreach (string seriesGUID in seriesManager.GetModifiedSeriesDataList().Keys)
            {
                // Visibility, unit, format and segment are always copied; limits, thickness, line
                // type and color are applied only when they differ.
                if (SeriesData.KeyExists(seriesGUID))
                {
                    SeriesData.SetSeriesVisible(seriesGUID, seriesManager.GetModifiedSeriesDataList()[seriesGUID].SeriesVisible);
                    SeriesData.SetAxisVisible(seriesGUID, seriesManager.GetModifiedSeriesDataList()[seriesGUID].AxisVisible);
                    SeriesData.SetUnit(seriesGUID, seriesManager.GetModifiedSeriesDataList()[seriesGUID].Unit);
                    SeriesData.SetFormat(seriesGUID, seriesManager.GetModifiedSeriesDataList()[seriesGUID].Format);
                    double minValue = seriesManager.GetModifiedSeriesDataList()[seriesGUID].Minimum;
                    // A changed minimum is applied only when the series has a grid row. The cell
                    // text is formatted with the series format and the invariant culture,
                    // SeriesData is updated, and the same Y-axis index is set on both the main and
                    // overview charts. Without a row, SeriesData keeps its old minimum.
                    if (SeriesData.GetMinimum(seriesGUID) != minValue)
                    {
                        int actRowIndex = GetDataGridRowIndexFromGUID(seriesGUID);
                        if (actRowIndex >= 0)
                        {
                            seriesDataGrid.Rows[actRowIndex].Cells["MinimumC"].Value = minValue.ToString(seriesManager.GetModifiedSeriesDataList()[seriesGUID].Format, CultureInfo.InvariantCulture);
                            SeriesData.SetMinimum(seriesGUID, minValue);
                            int yIndex = GetAssignYAxisIndex(mainChart, seriesGUID);
                            mainChart.ViewXY.YAxes[yIndex].Minimum = minValue;
                            InvalidateSeries(mainChart, seriesGUID);
                            overviewChart.ViewXY.YAxes[yIndex].Minimum = minValue;
                            InvalidateSeries(overviewChart, seriesGUID);

                            UpdateMinMaxCellColors(actRowIndex, seriesGUID);
                        }
                    }
                    double maxValue = seriesManager.GetModifiedSeriesDataList()[seriesGUID].Maximum;
                    // The maximum follows the same rules as the minimum.
                    if (SeriesData.GetMaximum(seriesGUID) != maxValue)
                    {
                        int actRowIndex = GetDataGridRowIndexFromGUID(seriesGUID);
                        if (actRowIndex >= 0)
                        {
                            seriesDataGrid.Rows[actRowIndex].Cells["MaximumC"].Value = maxValue.ToString(seriesManager.GetModifiedSeriesDataList()[seriesGUID].Format, CultureInfo.InvariantCulture);
                            SeriesData.SetMaximum(seriesGUID, maxValue);
                            int yIndex = GetAssignYAxisIndex(mainChart, seriesGUID);
                            mainChart.ViewXY.YAxes[yIndex].Maximum = maxValue;
                            InvalidateSeries(mainChart, seriesGUID);
                            overviewChart.ViewXY.YAxes[yIndex].Maximum = maxValue;
                            InvalidateSeries(overviewChart, seriesGUID);

                            UpdateMinMaxCellColors(actRowIndex, seriesGUID);
                        }
                    }
                    SeriesData.SetSegment(seriesGUID, seriesManager.GetModifiedSeriesDataList()[seriesGUID].ZeroBasedSegment);
                    int newSegnoTipoLinea = seriesManager.GetModifiedSeriesDataList()[seriesGUID].LinePenWidth;
                    if (SeriesData.GetThickness(seriesGUID) != newSegnoTipoLinea)
                    {
                        SeriesData.SetThickness(seriesGUID, newSegnoTipoLinea);
                        SetLineWidth(seriesGUID, newSegnoTipoLinea);
                    }
                    int newLineType = seriesManager.GetModifiedSeriesDataList()[seriesGUID].LineType;
                    // ApplySeriesLineType receives both the current and the new type.
                    if (SeriesData.GetLineType(seriesGUID) != newLineType)
                    {
                        int actualLineType = SeriesData.GetLineType(seriesGUID);
                        ApplySeriesLineType(seriesGUID, actualLineType, newLineType);
                    }
                    System.Drawing.Color newColor = seriesManager.GetModifiedSeriesDataList()[seriesGUID].SeriesColor;
                    if (SeriesData.GetColor(seriesGUID) != newColor)
                    {
                        SeriesData.SetColor(seriesGUID, newColor);
                        SetLineColor(seriesGUID, newColor);
                    }
                }
            }

            // Same refresh order as after a frequency conversion, without the Y-axis layout step.
            RecalcActiveChannelCount();
            UpdateSeriesDataGrid(true);
            RicalcoloLimitiX(SIDE.MAIN);
            RisistemazioneCursoriAlCentroDellAsseX(SIDE.MAIN);
            FixYAxesPositionMainChart_WithoutMainChartUpdate();
            SuperPostSeriesChange();
            RegenChartSeriesAndAxesVisibility_WithChartUpdate();

            // Ricalcolo i segmenti per tutte le serie
            SetSeriesSegment();

            // Aggiunta file gruppo
            for (int fileIndex = 1; fileIndex < LayOutComboBox.Items.Count; fileIndex++)
            {
                // Group layout files are reloaded for every combo entry from index 1 on, using the
                // snapshot at the same index; entry 0 is skipped and files that no longer exist
                // are ignored.
                string groupFilePathName = ((ChartLayout.DataSnapshot)(snapshots[fileIndex])).FileName;
                if (System.IO.File.Exists(groupFilePathName))
                {
                    int toCheck = fileIndex;
                    // toCheck is a copy, so any change LoadLayoutFile makes to it leaves the loop
                    // index alone.
                    LoadLayoutFile(false, groupFilePathName, ref toCheck, true);
                }
            }


            RecalculateLabelWidths();


            SetPropertiesChartLayout(ChannelGridAndChartSplitAutoPosition);

            // Re-enables the control; the discard handler does the same and nothing else.
            Enabled = true;
        }

        /// <summary>
        /// Conta i canali attivi escludendo quelli speciali (calcolati)
        /// </summary>
        public void RecalcActiveChannelCount()
        {
            MainLogFilePartActiveChanellCount = 0;
            ComparedLogFilePartActiveChanellCount = 0;
            foreach (string seriesGUID in SeriesData.GetACopyOfPrivateDictionary().Keys)
            {
                // Series with a formula are skipped. Any side other than MAIN, including NONE,
                // counts toward the compared part.
                if (SeriesData.GetFormula(seriesGUID) == "")
                {
                    if (SeriesData.GetSide(seriesGUID) == SIDE.MAIN)
                    {
                        MainLogFilePartActiveChanellCount++;
                    }
                    else
                    {
                        ComparedLogFilePartActiveChanellCount++;
                    }
                }
            }
        }

        private void OnSeriesChangesDiscarded(object sender, System.EventArgs e)
        {
            Enabled = true;
        }

        #endregion

        #region ListaCanaliCompattata
        /// <summary>
        /// Switches the channel list to compact mode: the button turns orange and offers expansion,
        /// rows are filtered again, the setting is stored and the quick grid is refreshed for the
        /// current selection.
        /// </summary>
        public void CompattaCanali()
        {
            ChannelCompactButton.Text = LanguageAndUIStaticClass.Tr("Expand");
            ChannelCompactButton.BackColor = System.Drawing.Color.Orange;
            ListaCanaliCompattata = true;
            RefreshGridRowVisibility();
            // Salvo il nuovo stato compattato fatto dall'utente in modo da ricordarlo alla prossima necessità
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CompactChannels_Enabled", new AppLevelECTSetting(System.Convert.ToString(true)));
            SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
        }

        /// <summary>
        /// Reverses CompattaCanali, resetting the button color to its default, and also refreshes
        /// the cursor display with index -1.
        /// </summary>
        public void EspandiCanali()
        {
            ChannelCompactButton.Text = LanguageAndUIStaticClass.Tr("Compact");
            ChannelCompactButton.BackColor = default(Color);
            ListaCanaliCompattata = false;
            RefreshGridRowVisibility();
            UpdateCursorDisplay(-1);
            // Mi salvo lo stato per l'utente, alla prossima apertura la lista verrà aperta
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CompactChannels_Enabled", new AppLevelECTSetting(System.Convert.ToString(false)));
            SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
        }
        #endregion

        #region ListaDettagliCompattata
        /// <summary>
        /// Same steps for the details list, stored under CompactChannelDetails_Enabled; unlike
        /// CompattaCanali it does not refresh the quick grid.
        /// </summary>
        public void CompattaDettagli()
        {
            DetailsCompactButton.Text = LanguageAndUIStaticClass.Tr("ExpandDetails");
            DetailsCompactButton.BackColor = System.Drawing.Color.Orange;
            ListaDettagliCompattata = true;
            RefreshGridRowVisibility();
            // Salvo il nuovo stato compattato fatto dall'utente in modo da ricordarlo alla prossima necessità
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CompactChannelDetails_Enabled", new AppLevelECTSetting(System.Convert.ToString(true)));
        }

        /// <summary>
        /// Reverses CompattaDettagli and refreshes the cursor display before storing the setting.
        /// </summary>
        public void EspandiDettagli()
        {
            DetailsCompactButton.Text = LanguageAndUIStaticClass.Tr("CompactDetails");
            DetailsCompactButton.BackColor = default(Color);
            ListaDettagliCompattata = false;
            RefreshGridRowVisibility();
            // The statistics between the cursors are computed only while their columns show.
            UpdateCursorDisplay(-1);
            // Mi salvo lo stato per l'utente
            SettingsStaticClass.ApplicationLevelSettingsObj.SetGeneralSetting("CompactChannelDetails_Enabled", new AppLevelECTSetting(System.Convert.ToString(false)));
        }
        #endregion
    }
}
