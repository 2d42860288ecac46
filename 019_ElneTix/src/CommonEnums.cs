namespace ElneTix
{
    public static class CommonEnums
    {
        /// <summary>
        /// None marks no data file type.
        /// </summary>
        public enum DataFileTypeEnum { none, ETL, EBL, MDF, CSV, TDMS, MF4, DAT, TwoD };

        /// <summary>
        /// Kind of value an input box asks for.
        /// </summary>
        public enum TipoDatoEnum : short { Integer_Type, Floating_Type };

        public enum SIDE
        {
            MAIN, COMPARED, NONE
        };

        /// <summary>A side's name: MAIN, COMPARED or NONE.</summary>
        public static string SideName(SIDE side) { return new[] { "MAIN", "COMPARED", "NONE" }[(int)side]; }

    }
}
