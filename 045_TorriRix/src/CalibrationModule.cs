namespace TorriRix
{
    /// <summary>Kinds of calibration scalings (CalibrationScalings column Type).</summary>
    public static class CalibrationModule
    {
        /// <summary>Lineare: a scaling given by its gains and offsets (G1, O1, G2, O2).</summary>
        public enum eCalibrationScaleType
        {
            Lineare = 1
        }
    }
}
