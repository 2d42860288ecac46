/*
 * Byte sub-function values 1–4. The default 0 has no member name.
 */
namespace bravelia.Diagnose.Comm.UDS
{
	// ISO 14229-1
	// 9.2.1.5 subFunction parameter definition
	public enum DiagnosticSessionType : byte
	{
		Default = 0x01,
		Programming = 0x02,
		Extended = 0x03,
		SafetySystem = 0x04
	}
}
