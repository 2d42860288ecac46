/*
 * Flags byte: NormalAndNetworkCommunicationMessages (0x03) is the two low flags OR-ed together, so
 * ToString of 3 prints that single name.
 */
using System;
using System.Runtime.CompilerServices;

namespace bravelia.Diagnose.Comm.UDS
{
	// ISO 14229-1
	// 7.5.2.5 Table 265 - Value of the communicationType parameter
	[Flags()]
	public enum CommunicationType : byte
	{
		NormalCommunicationMessages = 0x01,
		NetworkCommunicationMessages = 0x02,
		NormalAndNetworkCommunicationMessages = 0x03,
		Reserverd1 = 0x04,
		Reserverd2 = 0x08
	}
}
