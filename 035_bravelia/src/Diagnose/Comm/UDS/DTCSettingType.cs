namespace bravelia.Diagnose.Comm.UDS
{
	// ISO 14229-1
	// 12.2.1.5 subFunction parameter definition
	public enum DTCSettingType : byte
	{
		/// <summary>
		/// SubFunction values. With the suppress-positive-response bit set, On is sent as 0x81.
		/// </summary>
		On = 0x01,
		Off = 0x02
	}
}
