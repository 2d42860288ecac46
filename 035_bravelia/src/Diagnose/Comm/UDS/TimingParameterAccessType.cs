namespace bravelia.Diagnose.Comm.UDS
{
	// ISO 14229-1
	// Table 476 — Definition of the timingParameterAccessType value in the request message
	public enum TimingParameterAccessType : byte
	{
		/// <summary>
		/// SubFunction values in the low 7 bits. Bit 7 is left for the suppress-positive-response
		/// bit.
		/// </summary>
		ReadExtendedTimingParameterSet = 0x01,
		SetTimingParametersToDefaultValues = 0x02,
		ReadCurrentlyActiveTimingParameters = 0x03,
		SetTimingParametersToGivenValues = 0x04
	}
}
