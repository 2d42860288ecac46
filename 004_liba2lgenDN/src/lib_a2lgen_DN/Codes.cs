namespace lib_a2lgen_DN
{
    /// <summary>
    /// Return codes of Lib_a2lgen_DN.A2lgenDoA2L (A2lgenGetError gives their texts). The caller
    /// (006) reads codes up to 9 as generator codes, 9 meaning "see the error log".
    /// </summary>
    public enum A2lgenEECode
    {
        OK = 0,
        INIFileNotExist = 1,
        V0Inversion = 2,
        EmptyFilename = 3,
        INIFileNotExist2 = 4,
        DevFileNotExist = 5,
        A2LFileNotExist = 6,
        LogFileNotExist = 7,
        ParsingError = 8,
        ErrorCheckErrLog = 9
    }

    public partial class A2LGen
    {
        /// <summary>
        /// Results of ImportXMLDevice (-1: a required table is missing).
        /// </summary>
        public enum Code
        {
            Success = 0,
            DeviceFileNotExist = 1,
            ParsingError = 2
        }

        /// <summary>
        /// The input quantity of an axis given by its ELF variable: the measurement (channel)
        /// reading that variable, NO_INPUT_QUANTITY when no channel does.
        /// </summary>
        private string ResolveInputQuantity(string variable)
        {
            foreach (var kvp in measurements.Channels)
                if (kvp.Value.VarName == variable || kvp.Key == variable)
                    return string.IsNullOrEmpty(kvp.Value.Name) ? kvp.Key : kvp.Value.Name;
            return "NO_INPUT_QUANTITY";
        }
    }
}
