/*
 * Byte values: the event kinds 0x00–0x07 are plain numbers, while StoreEvent is the bit 0x40 OR-ed
 * onto one of them, for example OnTimerInterrupt | StoreEvent = 0x42.
 */
using System;

using System.Runtime.CompilerServices;

namespace bravelia.Diagnose.Comm.UDS
{
	// ISO 14229-1
	// 12.2.1.5 subFunction parameter definition
	[Flags()]
	public enum ResponseOnEventType : byte
	{
		StopResponseOnEvent = 0x00,
		OnDTCStatusChange = 0x01,
		OnTimerInterrupt = 0x02,
		OnChangeOfDataIdentifier = 0x03,
		ReportActivatedEvents = 0x04,
		StartResponseOnEvent = 0x05,
		ClearResponseOnEvent = 0x06,
		OnComparisonOfValues = 0x07,
		StoreEvent = 0x40
	}
}
