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
            MAIN, COMPARED, NONE,
            // The names the charting parts use for the same three sides.
            Main = MAIN, Left = MAIN, left = MAIN, LEFT = MAIN, sx = MAIN, SIDELEFT = MAIN, SIDE_DX = MAIN, SIDE_A = MAIN, ASSE_MAIN = MAIN, SX_RIGHT = MAIN,
            Compared = COMPARED, right = COMPARED, SIDE_SX = COMPARED, SIDE_B = COMPARED, IMPORT_EXPORT = COMPARED,
            SIDE0 = MAIN, SIDE1 = COMPARED, SX = MAIN, Undefined = NONE,
            SIDE_MULTIPLE = NONE
        };

        /// <summary>A side's own name: ToString may give any of its aliases.</summary>
        public static string SideName(SIDE side) { return new[] { "MAIN", "COMPARED", "NONE" }[(int)side]; }

    }
}
