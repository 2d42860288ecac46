/*
 * Exports a part's channel data to an MDF file on disk. GeneraMDF2 reads the sample times from the
 * time channel, then reads each point-coordinate channel into a matrix with one row per channel
 * and one column per time sample, using HasValue to replace unusable numbers with NaN. The times
 * and the matrix go to MDFWriter.Write, together with the part's header, duration, start date, UTC
 * offset, channels and bands. Each checked failure returns false, and unless silent is set every
 * outcome is reported through Filtered_Gestione_MsgBox.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using GallaNor;
using Microsoft.VisualBasic;
using IxneLor;
using LandaVik;
using TorriRix;


namespace ElneTix
{
    public static class MDFUtility
    {

        /// <summary>
        /// Treats NaN, both infinities and the two extreme doubles as having no value, so 1.5
        /// passes while double.MaxValue is rejected.
        /// </summary>
        public static bool HasValue(double value)
        {
            return !double.IsNaN(value) && !double.IsInfinity(value) &&
                   value != double.MaxValue && value != double.MinValue;
        }

        /// <summary>
        /// Returns true only when MDFWriter.Write succeeds. bandeChart is passed to the writer
        /// unchanged. With silent set, no message box is shown on any path.
        /// </summary>
        public static bool GeneraMDF2(Form ELVENOChartParentForm, List<BandClass> bandeChart, string targetfile, PartClass myparteo, bool silent)
        {
            bool Result = false;

            // *** Prende il canale dei tempi e il gruppo di canali che il seme ha caricato originariamente ***
            if (myparteo.CanaleTempi.Length == 0)
            {
                if (!silent)
                {
                    string[] vMessageBoxAdditionalArgs = default;
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ELVENOChartParentForm, MsgBoxStyle.OkOnly, 55, vMessageBoxAdditionalArgs);
                }
                return Result;
            }

            // Only the first element of the time channel array is read for the sample times, but
            // the whole array is still passed to MDFWriter.
            MemoryBasedChannel[] Tempi = myparteo.CanaleTempi;
            MemoryBasedChannel[] Channel_group_temporaneo = myparteo.CoordinatePuntiCanale;

            // *** Prende i valori dal MemoryChannel associato ai tempi ***
            double[] vals = new double[0];
            bool ok = Tempi[0].GetValues(ref vals);
            if (!ok)
            {
                if (!silent)
                {
                    string[] vMessageBoxAdditionalArgs = default;
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ELVENOChartParentForm, MsgBoxStyle.OkOnly, 51, vMessageBoxAdditionalArgs);
                }
                return Result;
            }
            double[,] Matrice_Da_Scrivere = new double[0, 0];
            try
            {
                // The allocation sits in a try so that a size that cannot be allocated, such as a
                // huge channel-by-sample count, ends in message 51 and false instead of an
                // exception. Three channels and 1000 times give a 3 by 1000 matrix.
                Matrice_Da_Scrivere = new double[Channel_group_temporaneo.Length, vals.Length];
            }
            catch
            {
                if (!silent)
                {
                    string[] vMessageBoxAdditionalArgs = default;
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ELVENOChartParentForm, MsgBoxStyle.OkOnly, ID: 51, Arg: vMessageBoxAdditionalArgs);
                }
                return Result;
            }

            for (int k = 0, loopTo = Channel_group_temporaneo.Length - 1; k <= loopTo; k++)
            {
                double[] tmpval = new double[0];
                ok = Channel_group_temporaneo[k].GetValues(ref tmpval);
                if (!ok)
                {
                    if (!silent)
                    {
                        string[] vMessageBoxAdditionalArgs = default;
                        LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ELVENOChartParentForm, MsgBoxStyle.OkOnly, ID: 51, Arg: vMessageBoxAdditionalArgs);
                    }
                    return Result;
                }

                // The inner loop runs over the time count, so each row holds exactly one value per
                // time sample, and any value rejected by HasValue is stored as NaN.
                for (int i = 0, loopTo1 = vals.Length - 1; i <= loopTo1; i++)
                {
                    if (MDFUtility.HasValue(tmpval[i]))
                        Matrice_Da_Scrivere[k, i] = tmpval[i];
                    else
                        Matrice_Da_Scrivere[k, i] = double.NaN;
                }
            }

            // *** Genera l'MDF e ne salva i contenuti su HD ***
            var MDF = new MDFWriter(targetfile, myparteo.IntestazioneParte,
                myparteo.Duration, myparteo.DataInizioParte, myparteo.UTCTimeOffsetInMinutes, myparteo.Channels, Tempi, Channel_group_temporaneo, bandeChart);
            var mdfInfo = new List<string>();
            var mdfWarning = new List<string>();
            string[] MessageBoxAdditionalArgs = null;

            // Write fills mdfInfo and mdfWarning through ref. mdfInfo is not read again in this
            // method.
            if (MDF.Write(ref mdfInfo, ref mdfWarning, vals, Matrice_Da_Scrivere))
            {
                // Warnings are joined with CRLF into a single argument for message 32, and success
                // message 1 still follows, so a write with warnings shows two boxes.
                if (mdfWarning.Count > 0)
                {
                    string[] stringArray = mdfWarning.ToArray();
                    string allmessages = string.Join("\r\n", stringArray);
                    if (!silent)
                    {
                        string[] vMessageBoxAdditionalArgs = new string[] { allmessages };
                        LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ELVENOChartParentForm, MsgBoxStyle.OkOnly, 32, vMessageBoxAdditionalArgs);
                    }
                }

                if (!silent)
                {
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ELVENOChartParentForm, MsgBoxStyle.OkOnly, ID: 1, Arg: MessageBoxAdditionalArgs);
                }
                Result = true;
            }
            else
            {
                if (!silent)
                {
                    LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(ELVENOChartParentForm, MsgBoxStyle.OkOnly, ID: 10, Arg: MessageBoxAdditionalArgs);
                }
            }

            return Result;
        }
    }
}
