/*
 * Int-backed values 1–5. The default 0 matches no member.
 */
namespace bravelia.Diagnose.Comm.UDS
{
	// ISO 14229-1
	// K.1 modeOfOperation definition
	public enum ModeOfOperationType
	{
		AddFile = 0x01,
		DeleteFile = 0x02,
		ReplaceFile = 0x03,
		ReadFile = 0x04,
		ReadDir = 0x05
	}
}
