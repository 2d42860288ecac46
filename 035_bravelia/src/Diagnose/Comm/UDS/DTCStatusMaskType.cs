/*
 * Byte-backed status bits, one member per bit. Combine them with |, for example TestFailed |
 * ConfirmedDTC = 0x09. 0xFF sets all eight bits.
 */
using System;

using System.Runtime.CompilerServices;

namespace bravelia.Diagnose.Comm.UDS
{
	// ISO 14229-1
	// D.2 DTCStatusMask definition
	[Flags()]
	public enum DTCStatusMaskType : byte
	{
		TestFailed = 0x01,
		TestFailedThisOperationCycle = 0x02,
		PendingDTC = 0x04,
		ConfirmedDTC = 0x08,
		TestNotCompletedSinceLastClear = 0x10,
		TestFailedSinceLastClear = 0x20,
		TestNotCompletedThisOperationCycle = 0x40,
		WarningIndicatorRequested = 0x80
	}
}
