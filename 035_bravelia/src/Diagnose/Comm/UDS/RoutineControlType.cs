/*
 * Byte-backed RoutineControl sub-function values 1–3. The default 0 has no member name.
 */
using System.Runtime.CompilerServices;

namespace bravelia.Diagnose.Comm.UDS
{
	// ISO 14229-1
	// 16.2.1.5 subFunction parameter definition
	public enum RoutineControlType : byte
	{
		StartRoutine = 0x01,
		StopRoutine = 0x02,
		RequestRoutineResults = 0x03
	}
}
