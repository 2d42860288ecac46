namespace bravelia.Diagnose.Comm.UDS
{
	// ISO 14229-1
	// B.1 subFunction parameter definition
	public enum ResetType
	{
		/// <summary>
		/// The enum is int-based, so cast the value to byte when encoding. Bit 7 of the subFunction
		/// byte remains the suppress-positive-response bit.
		/// </summary>
		HardReset = 0x01,
		KeyOffOnReset = 0x02,
		SoftReset = 0x03,
		EnableRapidPowerShutDown = 0x04,
		DisableRapidPowerShutDown = 0x05
	}
}
