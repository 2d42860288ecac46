/*
 * Byte-backed transmission mode values 1–4, ending at StopSending. The default 0 has no name.
 */
using System.Runtime.CompilerServices;

namespace bravelia.Diagnose.Comm.UDS
{
	// ISO 14229-1
	// 15.2.1.5 subFunction parameter definition
	public enum TransmissionModeType : byte
	{
		SendAtSlowRate = 0x01,
		SendAtMediumRate = 0x02,
		SendAtFastRate = 0x03,
		StopSending = 0x04
	}
}
