namespace ElneTix
{
    public static class CommonEnums
    {
        /// <summary>
        /// None marks no data file type.
        /// </summary>
        public enum DataFileTypeEnum { none, ETL, EBL, MDF, CSV, TDMS };

        public enum SIDE { MAIN, COMPARED, NONE };

    }
}
