/*
 * Int-backed values 0x00–0x04. The two SAE J2012 entries differ only by their numeric suffix.
 */
using System.Runtime.CompilerServices;

namespace bravelia.Diagnose.Comm.UDS
{
	// ISO 14229-1
	// D.1 ISO 14229-1 format
	public enum DTCFormatIdentifier
	{
		SAE_J2012_DA_DTCFormat_00 = 0x00,
		ISO_14229_1_DTCFormat = 0x01,
		SAE_J1939_73_DTCFormat = 0x02,
		ISO_11992_4_DTCFormat = 0x03,
		SAE_J2012_DA_DTCFormat_04 = 0x04
	}
}
