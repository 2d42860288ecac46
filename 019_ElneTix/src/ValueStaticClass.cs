using System;

namespace ElneTix
{
    /// <summary>
    /// Costanti di tolleranza e di rappresentazione dei valori dei segnali
    /// </summary>
    public class ValueStaticClass
    {
        public const Int16 tolleranzaValoriCifre = 6;
        /// <summary>
        /// Matches tolleranzaValoriCifre: six decimal places give a tolerance of 1e-6.
        /// </summary>
        public const double tolleranzaValori = 0.000001;
        public const double SignalYVisibilityGraceFrameThickness = 1.0;
        public const double SignalYEqualizator = 0.0001;
    }
}
