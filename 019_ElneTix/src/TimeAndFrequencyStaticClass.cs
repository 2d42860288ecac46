/*
 * Keeps a process-wide time tolerance derived from the maximum frequency. Setting MaxFrequency
 * recomputes the tolerance as 1/(f × 100), clamped between 1e-10 and 1e-6, together with
 * tolleranzaTempiCifre, the number of decimals in the tolerance's formatted text. With no
 * frequency set, the tolerance is the minimum with 10 digits. GetTolleranzaTempi computes it on
 * first use, and ResetTolleranzaTempi clears both values.
 */
using System;

using LandaVik;

namespace ElneTix
{
    public static class TimeAndFrequencyStaticClass
    {
        static double _maxFrequency = 0.0;
        static double _tolleranzaTempi = 0.0;

        public const double tolleranzaTempiMinima = 0.0000000001;
        public const double tolleranzaTempiMassima = 0.000001;
        public static Int16 tolleranzaTempiCifre=10;  // va corretto quando si imposta la frequenza massima

        /// <summary>
        /// Imposta la frequenza massima cioè la risoluzione di base, la minima unità di tempo discreta 
        /// come sistema di riferimento.
        /// La funzione richiama il calcolo della tolleranza massima associata temporalmente
        /// </summary>
        
        public static double MaxFrequency
        {
            get { return _maxFrequency; }
            set 
            { 
                _maxFrequency = value;
                CalculateTimeTolerance();

            }

        }

        public static void ResetTolleranzaTempi()
        {
            _tolleranzaTempi = 0.0;
            _maxFrequency = 0.0;
        }

        public static double GetTolleranzaTempi()
        {
            if (_tolleranzaTempi == 0)
                CalculateTimeTolerance();
            return _tolleranzaTempi;
        }

        public static void CalculateTimeTolerance()
        {
            if (_maxFrequency == 0)
            {
                _tolleranzaTempi = tolleranzaTempiMinima;
                tolleranzaTempiCifre = 10;
            }
            else
            {
                // For 1e7 Hz this gives 1e-9, which stays as is; for 1000 Hz it gives 1e-5, which
                // is clamped to 1e-6.
                double tT = (1 / (_maxFrequency * 100.0));
                if (tT > tolleranzaTempiMassima)
                {
                    tT = tolleranzaTempiMassima;
                }
                if (tT < tolleranzaTempiMinima)
                {
                    tT = tolleranzaTempiMinima;
                }
                
            _tolleranzaTempi = tT;

            string[] T = StringModule.NUM_to_STRINGA_decimali_significativi(_tolleranzaTempi, 10, ".").Split('.');

            // When the formatted text has no '.', 10 digits are assumed.
            if (T.Length == 2)
                tolleranzaTempiCifre = (short)T[1].Length;
            else
                tolleranzaTempiCifre = 10;

            }

        }
    }
}
