/*
 * Description attributes hold the display text. PHYSICAL is 0 and the default.
 */
using System.ComponentModel;

namespace bravelia.Diagnose.ODX
{
	public enum AddressingType
	{
		[Description("Physical")]
		PHYSICAL,
		[Description("Functional")]
		FUNCTIONAL,
		[Description("Functional or Physical")]
		FUNCTIONAL_OR_PHYSICAL
	}
}
