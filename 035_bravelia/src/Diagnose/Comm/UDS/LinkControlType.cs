/*
 * Byte-backed LinkControl sub-function values 1–3. The default 0 has no member name.
 */
namespace bravelia.Diagnose.Comm.UDS
{
	// ISO 14229-1
	// 13.2.1.5 subFunction parameter definition
	public enum LinkControlType : byte
	{
		VerifyModeTransitionWithFixedParameter = 0x01,
		VerifyModeTransitionWithSpecificParameter = 0x02,
		TransitionMode = 0x03
	}
}
