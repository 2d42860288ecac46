/*
 * BINARY is 0 and the default. Only the other two members have Description text.
 */
using System.ComponentModel;

namespace bravelia.Diagnose.ODX
{
	public enum DataFormatType
	{
		BINARY,
		[Description("Intel Hex")]
		INTEL_HEX,
		[Description("Motorola S")]
		MOTOROLA_S
	}
}
