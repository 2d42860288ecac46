/*
 * ZERO is 0 and END_OF_PDU is 1. HEX_FF is set explicitly to 0xFF.
 */
namespace bravelia.Diagnose.ODX
{
	public enum TerminationType
	{
		ZERO,
		END_OF_PDU,
		HEX_FF = 0xFF
	}
}
